Option Strict On
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileReader

    '*******************************************************************
    'Reads the channel files of a SIP device in order to get the
    ' channel, extension, control, server and audio group data from them
    '*******************************************************************
    Private Function ReadMultiSIPChannels(ByRef ReadVals As clsReadVals,
                                ByRef SIPRecs As List(Of dbSIPChannel),
                                ByRef ExtRecs As List(Of dbSIPExtension),
                                ByRef GroupRecs As List(Of dbSIPAudioGroup),
                                ByRef ServerRecs As List(Of dbSIPServer),
                                ByRef CtrlRecs As List(Of dbSIPControl),
                                ChanNums As HashSet(Of Integer),
                                ExtNums As HashSet(Of Integer),
                                CtrlNums As HashSet(Of Integer)) As Boolean

        ' ChanNums, ExtNums and CtrlNums hold zero-based channel numbers. Only channels in at
        ' least one of these sets are read. A file that cannot be read sets the result to False,
        ' but the loop goes on with the other channels. Any exception ends the whole read with
        ' False.
        Dim Succeeded As Boolean
        Dim I As Integer
        Dim J As Integer
        Dim FileName As String
        Dim PageCount As Integer
        Dim PlayCnt As Integer
        Dim OK As Boolean

        Dim MacNum As String
        Dim DevType As Integer
        Dim VersObj As Version
        Dim FeatSet As FeatureSet
        Dim TmpStr As String
        Dim FileStr As String
        Dim GeneralStr As String
        Dim KeyName As String
        Dim GroupNum As String
        Dim Channels As Integer
        Dim NumChans As Integer
        Dim ChanNum As Integer

        Dim DefaultUsed As Boolean
        Dim DefaultsSet As Boolean

        Dim HasChannels As Boolean
        Dim HasExt As Boolean
        Dim HasCtrl As Boolean
        Dim IsSample As Boolean
        Dim HasTLSAuth As Boolean
        Dim HasSRTP As Boolean
        Dim HasRegVals As Boolean
        Dim HasRelayTone As Boolean
        Dim HasSIPCtrl As Boolean
        Dim HasVideo As Boolean
        Dim SIPLevel As DeviceEnums.SIPLevels

        Dim ChanItem As dbSIPChannel = Nothing
        Dim ExtItem As dbSIPExtension = Nothing
        Dim CtrlItem As dbSIPControl = Nothing
        Dim SvrItem As dbSIPServer = Nothing
        Dim GroupItem As dbSIPAudioGroup = Nothing
        Dim AllowedGroups As HashSet(Of String) = Nothing
        Dim TmpList As List(Of SERVER_VALS) = Nothing

        Try

            ' Succeeded starts True and is only ever cleared. Later channels are still read after
            ' one fails, so the caller gets every record that could be built.
            Succeeded = True
            GeneralStr = ""

            'Create new record objects
            SIPRecs = New List(Of dbSIPChannel)
            ' The output lists are always replaced with new ones. Whatever the caller passed in is
            ' dropped, and the outputs are never Nothing, even on an early return or an exception.
            ExtRecs = New List(Of dbSIPExtension)
            GroupRecs = New List(Of dbSIPAudioGroup)
            ServerRecs = New List(Of dbSIPServer)
            CtrlRecs = New List(Of dbSIPControl)
            AllowedGroups = New HashSet(Of String)

            'Get values that will be used over and over
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet
            Channels = ReadVals.Channels

            'Check which features apply to this device and version
            IsSample = DeviceInfo.IsSampleDevice(MacNum)
            ' Only TLS and SRTP depend on the feature set as well as the version. The other checks
            ' use the version alone.
            HasTLSAuth = DEVINFO(DevType).SIP_TLSTransport.HasFeature(FeatSet, VersObj)
            HasSRTP = DEVINFO(DevType).SIP_SRTP.HasFeature(FeatSet, VersObj)
            ' The channel count comes from the device data, not from the request sets. A requested
            ' channel number at or above NumChans is never read.
            NumChans = DEVINFO.GetNumSIPChannels(DevType, FeatSet, VersObj, Channels)
            HasRegVals = DEVINFO(DevType).SIPRegVals.HasFeature(VersObj)
            HasRelayTone = DEVINFO(DevType).SIPRelayTone.HasFeature(VersObj)
            HasSIPCtrl = DEVINFO(DevType).SIPControl.HasFeature(VersObj)
            HasVideo = DEVINFO(DevType).HasVideo
            SIPLevel = DEVINFO(DevType).SIPLevel

            ' A device with no SIP channels returns True with all five lists empty.
            If NumChans <= 0 Then
                Return Succeeded
            End If

            'Only get general text values if this device has them
            If DEVINFO(DevType).SIPEngConvert.HasFeature(VersObj) Then

                ' GeneralStr stays empty when the device lacks this feature or the file is absent.
                ' Every later lookup in GeneralStr then finds nothing, and the defaults remain.
                FileName = DataFiles.GetFileName(VoipFiles.EngineerDebug)
                FileName = GetFullPath(ReadVals, FileName)
                If System.IO.File.Exists(FileName) Then

                    'If it is missing, do not worry about it, proceed with other files
                    ReadCompleteFile(FileName, GeneralStr)

                End If

            End If

            'Loop through channels
            For I = 1 To NumChans

                ' Files are numbered from 1 and records from 0. For example, I = 1 reads the file
                ' formatted with 1 and fills records for channel 0.
                ChanNum = I - 1
                DefaultUsed = False

                'If not in list of channels to fill, skip to save time
                HasChannels = False
                HasExt = False
                HasCtrl = False

                If ChanNums.Contains(ChanNum) Then
                    HasChannels = True
                End If
                If ExtNums.Contains(ChanNum) Then
                    HasExt = True
                End If
                ' Control data is gathered only when this version supports SIP control. Otherwise
                ' CtrlNums is ignored.
                If HasSIPCtrl AndAlso CtrlNums.Contains(ChanNum) Then
                    HasCtrl = True
                End If

                ' A skipped channel also gets no server or audio group records, even when
                ' MissingOnly is False.
                If Not (HasChannels Or HasExt Or HasCtrl) Then
                    Continue For
                End If

                'Otherwise, read the channel file
                FileStr = ""
                FileName = DataFiles.GetFileName(VoipFiles.SIP)
                FileName = GetFullPath(ReadVals, String.Format(FileName, I))
                ' When UseDefaults is set, a missing channel file is replaced by channel 1's file.
                ' DefaultUsed then makes the phone number and ports below get adjusted for this
                ' channel.
                If Not System.IO.File.Exists(FileName) Then
                    'Do not give error if missing, use the first channel as default
                    If ReadVals.UseDefaults Then
                        DefaultUsed = True
                        FileName = DataFiles.GetFileName(VoipFiles.SIP)
                        FileName = GetFullPath(ReadVals, String.Format(FileName, 1))
                    Else
                        Succeeded = False
                    End If
                End If

                'Import the data from this file
                If Not ReadCompleteFile(FileName, FileStr) Then
                    Succeeded = False
                Else

                    '******************************************************
                    'Channel data
                    '******************************************************
                    If HasChannels Then

                        ChanItem = New dbSIPChannel()
                        modDefaultVIP.InitDefaults(ChanItem, DevType, ChanNum)
                        ChanItem.MacNum = MacNum
                        ChanItem.Channel = ChanNum

                        '*** Item 1 - PhoneNumber
                        TmpStr = GetItemValue(FileStr, "phonenumber", OK)
                        ' `And` here means both tests run. Only an absent key (OK False) falls
                        ' back to "name"; a key that is present but empty stays empty.
                        If Len(TmpStr) = 0 And Not OK Then
                            'If missing, mark the record as needing updated
                            ' and use the name value instead
                            ReadVals.NeedsUpdate = True
                            TmpStr = GetItemValue(FileStr, "name")
                        End If
                        ChanItem.PhoneNumber = TmpStr
                        If DefaultUsed Then
                            ' The value came from channel 1's file, so it is adjusted for ChanNum.
                            ' The kind argument 1 differs from the 2 used for ports.
                            ChanItem.PhoneNumber = AdjustDefaultValue(ChanItem.PhoneNumber, ChanNum, 1)
                        End If

                        '*** Item 2 - AutoDestination
                        ChanItem.AutoDestination = GetItemValue(FileStr, "autodestination")

                        '*** Item 3 - UserName
                        ChanItem.UserName = GetItemValue(FileStr, "username")

                        '*** Item 4 - PassWord
                        ChanItem.Secret = GetItemValue(FileStr, "secret")

                        '*** Item 5 - CIDName
                        ChanItem.CIDName = GetItemValue(FileStr, "cidname")

                        '*** Item 6 - CIDNumber
                        ChanItem.CIDNumber = GetItemValue(FileStr, "cidnumber")

                        '*** Item 7 - Proxy Address
                        ChanItem.ProxyAddress = GetItemValue(FileStr, "proxyaddress")

                        '*** Item 8 - Proxy UDP Port
                        ChanItem.ProxyPort = CInt(Val(GetItemValue(FileStr, "proxyport")))

                        '*** Item 9 - SIP UDP Port
                        ChanItem.SIPPort = CInt(Val(GetItemValue(FileStr, "sipport")))

                        '*** Item 10 - RTP Port
                        ChanItem.RTPPort = CInt(Val(GetItemValue(FileStr, "rtpport")))
                        If DefaultUsed Then
                            ChanItem.RTPPort = CInt(AdjustDefaultValue(CStr(ChanItem.RTPPort), ChanNum, 2))
                        End If

                        '*** Item 11 Register with Proxy
                        ChanItem.RegisterProxy = (Val(GetItemValue(FileStr, "register")) <> 0)

                        '*** Item 12
                        'VOXSilence
                        TmpStr = GetItemValue(FileStr, "voxsilence")
                        ' This check uses Len only, so an empty value is treated the same as a
                        ' missing key.
                        If Len(TmpStr) > 0 Then
                            ChanItem.VOXSilence = (Val(TmpStr) <> 0)
                        Else
                            ChanItem.VOXSilence = False
                            '---------------------------------------------
                            'If value is missing and was added this version, then
                            '    set to cause record to be marked as NeedsUpdate
                            '---------------------------------------------
                            If DEVINFO(DevType).SIPVOXSilence.HasFeature(VersObj) Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If

                        '*** Item 13 - Realm
                        ChanItem.Realm = GetItemValue(FileStr, "realm", OK)
                        ' Only a truly absent key flags the record. A realm that is present but
                        ' empty is accepted.
                        If Len(ChanItem.Realm) = 0 And Not OK Then

                            'If is device that should have value for this version but doesn't
                            '(and parameter is indeed missing, not empty)
                            '  Then cause record to be marked as NeedsUpdate
                            If HasRegVals Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If

                        '*** Item 14 - Outbound Proxy
                        ChanItem.OutboundProxy = GetItemValue(FileStr, "outboundproxy", OK)
                        If Len(ChanItem.OutboundProxy) = 0 And Not OK Then

                            'If is device that should have value for this version but doesn't
                            '(and parameter is indeed missing, not empty)
                            '  Then cause record to be marked as NeedsUpdate
                            If HasRegVals Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If

                        '*** Item 15 - Outbound UDP Port
                        ChanItem.OutboundPort = CInt(Val(GetItemValue(FileStr, "outboundport")))
                        ' An explicit 0 cannot be told apart from a missing value. Both become
                        ' 5060 and are flagged when HasRegVals is set.
                        If ChanItem.OutboundPort = 0 Then

                            'Set value to 5060 if missing
                            ChanItem.OutboundPort = 5060
                            If HasRegVals Then

                                'Also flag record as needing updated if this device
                                ' should have this value for this version
                                ReadVals.NeedsUpdate = True

                            End If

                        End If

                        '*** Item 16 - Extension Description
                        ChanItem.Description = GetItemValue(FileStr, "extdesc")

                        '*** Item 17 - Backup Extension
                        '---------------------------------------------
                        'If value is missing and was added this version, then
                        '    set to cause record to be marked as NeedsUpdate
                        '---------------------------------------------
                        TmpStr = GetItemValue(FileStr, "secautodest", OK)
                        If Len(TmpStr) = 0 And Not OK Then

                            '(and parameter is indeed missing, not empty)
                            '    Set flag that needs updated to true
                            ' if this is right version to get this value for this device type
                            If DEVINFO(DevType).SIPSecAutoDest.HasFeature(VersObj) Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        ' This is assigned even when the key is missing, so the record then holds
                        ' an empty string.
                        ChanItem.SecAutoDestination() = TmpStr

                        '*** Item 18 - Inactivity Timer
                        TmpStr = GetItemValue(FileStr, "inactivitytimeout")
                        If Len(TmpStr) > 0 Then
                            ChanItem.IdleTimeout = CInt(Val(TmpStr))

                        Else
                            'Otherwise, if not included in resulting file:
                            '  If is expected to be present for this device type 
                            '   AND this is the version where this field EXISTS
                            'Then this needs to be updated once uploaded
                            ChanItem.IdleTimeout = DEVINFO(DevType).DefaultIdleTimeout

                            ' Both the inactivity timer and the connection timer use the
                            ' SIPCtrlTimers feature for their update flag.
                            If DEVINFO(DevType).SIPCtrlTimers.HasFeature(VersObj) Then

                                ReadVals.NeedsUpdate = True

                            End If

                        End If

                        '*** Item 19 - Connection Timer
                        TmpStr = GetItemValue(FileStr, "connectiontimeout")
                        If Len(TmpStr) > 0 Then
                            ChanItem.CallTimer = CInt(Val(TmpStr))
                        Else
                            ChanItem.CallTimer = DEVINFO(DevType).DefaultCallTimer
                            If DEVINFO(DevType).SIPCtrlTimers.HasFeature(VersObj) Then
                                'Write a needs updated record if file exists but value is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If

                        '*** Item 20 - DNS SRV Records
                        TmpStr = GetItemValue(FileStr, "dnssrvrecord")
                        If Len(TmpStr) > 0 Then
                            ChanItem.DNSSrv = (Val(TmpStr) <> 0)
                        Else
                            ChanItem.DNSSrv = False
                            If DEVINFO(DevType).SIPBackups.HasFeature(VersObj) Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If

                        '*** Item 21 - Relay Tone
                        TmpStr = GetItemValue(FileStr, "dtmfrelaytone")
                        ' A blank tone becomes "#" only on devices with relay tone. A "#" read on
                        ' a device without relay tone is not assigned, so the InitDefaults value
                        ' stays. Any other value is always kept.
                        If String.IsNullOrWhiteSpace(TmpStr) Then
                            ChanItem.RelayTone = If(HasRelayTone, "#", String.Empty)
                        Else
                            If HasRelayTone Or (TmpStr <> "#") Then
                                ChanItem.RelayTone = TmpStr
                            End If
                        End If

                        '*** Item 22 - VideoRTP Port
                        ChanItem.RTPVideoPort = CInt(Val(GetItemValue(FileStr, "rtpvideoport")))
                        ' A missing port gets the per-channel default, which needs no adjusting.
                        ' Only a value copied from channel 1's file goes through
                        ' AdjustDefaultValue.
                        If ChanItem.RTPVideoPort = 0 Then
                            'If missing, set value to the initial default
                            ChanItem.RTPVideoPort = DeviceInfo.GetRTPVideoPort(ChanNum)
                            If HasVideo Then
                                'Also flag record as needing updated for devices with video
                                ReadVals.NeedsUpdate = True

                            End If
                        Else
                            If DefaultUsed Then
                                ChanItem.RTPVideoPort = CInt(AdjustDefaultValue(CStr(ChanItem.RTPVideoPort), ChanNum, 2))
                            End If
                        End If

                        '*** Item 23 - VideoRTP Payload
                        ChanItem.RTPVideoPayload = CInt(Val(GetItemValue(FileStr, "rtpvideopayload")))
                        ' 96 is the first dynamic RTP payload type. An explicit 0 is also
                        ' replaced.
                        If ChanItem.RTPVideoPayload = 0 Then
                            'If missing, set value to 96
                            ChanItem.RTPVideoPayload = 96
                            If HasVideo Then
                                'Also flag record as needing updated for devices with video
                                ReadVals.NeedsUpdate = True

                            End If
                        End If

                        '*** Item 24 - Options Timer
                        TmpStr = GetItemValue(FileStr, "optionstimer", OK)
                        ' A key that is present but empty gives 0, with no flag and no
                        ' general-file lookup. Only an absent key is flagged and then looked up in
                        ' the general file.
                        If OK And Len(TmpStr) > 0 Then
                            ChanItem.OptionsTimer = CInt(Val(TmpStr))
                        Else

                            ChanItem.OptionsTimer = 0
                            If Not OK Then

                                'Force record to need updated if this version has this value
                                If DEVINFO(DevType).SIPOptTimers.HasFeature(VersObj) Then
                                    ' The flag is set before the general-file lookup, so it stays
                                    ' set even when the general file supplies the value.
                                    ReadVals.NeedsUpdate = True
                                End If

                                'Now check for value in general file
                                ' and set appropriate value if present
                                TmpStr = GetItemValue(GeneralStr, "optionstimer", OK)
                                If OK And Len(TmpStr) > 0 Then
                                    ChanItem.OptionsTimer = CInt(Val(TmpStr))
                                End If
                            End If
                        End If

                        '*** Item 25 - Keep Alive Timer
                        TmpStr = GetItemValue(FileStr, "keepalivetimer", OK)
                        If OK And Len(TmpStr) > 0 Then
                            ChanItem.KeepAliveTimer = CInt(Val(TmpStr))
                        Else

                            ' 3600 is used when the key is empty or absent. The general file can
                            ' override it only when the key is absent.
                            ChanItem.KeepAliveTimer = 3600
                            If Not OK Then

                                'Force record to need updated if this version has this value
                                If DEVINFO(DevType).SIPOptTimers.HasFeature(VersObj) Then
                                    ReadVals.NeedsUpdate = True
                                End If

                                'Now check for value in general file
                                ' and set appropriate value if present
                                TmpStr = GetItemValue(GeneralStr, "keepalivetimer", OK)
                                If OK And Len(TmpStr) > 0 Then
                                    ChanItem.KeepAliveTimer = CInt(Val(TmpStr))
                                End If
                            End If
                        End If

                        '*** Item 26
                        'Busy Message
                        TmpStr = GetItemValue(FileStr, "busymessage", OK)
                        ' Presence alone decides here, so an empty busy message in the channel
                        ' file is kept rather than replaced from the general file.
                        If OK Then
                            ChanItem.BusyMessage = TmpStr
                        Else

                            'Set value to null string if missing
                            ChanItem.BusyMessage = ""

                            'Also flag record as needing updated if this version has this value
                            If DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj) Then
                                ReadVals.NeedsUpdate = True
                            End If

                            'Check for value in general file
                            TmpStr = GetItemValue(GeneralStr, "busymessage", OK)
                            If OK Then
                                ChanItem.BusyMessage = TmpStr
                            End If
                        End If

                        '*********************************************************
                        'If this file indicates the number of VIP channels,
                        ' then set it
                        '*********************************************************
                        TmpStr = GetItemValue(FileStr, "allowedviptosipchannels")
                        ' Non-digit or blank values leave the InitDefaults channel count in place.
                        If Not String.IsNullOrWhiteSpace(TmpStr) AndAlso
                                IsDigitString(TmpStr) Then
                            ChanItem.VIPChannels = CInt(Val(TmpStr))
                        End If

                        '********************************************
                        'SIP over TLS values
                        '********************************************

                        '*** Item 28 - Proxy Port TLS
                        TmpStr = GetItemValue(FileStr, "proxyporttls", OK)
                        ' A key that is present but not numeric also takes the ElseIf branch. It
                        ' flags the record and keeps the InitDefaults port.
                        If OK And IsDigitString(TmpStr) Then
                            ChanItem.ProxyPortTLS = CInt(Val(TmpStr))
                        ElseIf HasTLSAuth Then

                            'Report values as needing updating if missing
                            ReadVals.NeedsUpdate = True
                        End If

                        '*********************************************************
                        '*** Item 29 - SIP Port TLS
                        TmpStr = GetItemValue(FileStr, "sipporttls", OK)
                        If OK And IsDigitString(TmpStr) Then
                            ChanItem.SIPPortTLS = CInt(Val(TmpStr))
                        ElseIf HasTLSAuth Then

                            'Report values as needing updating if missing
                            ReadVals.NeedsUpdate = True
                        End If


                        '*********************************************************
                        '*** Item 30 - OutboundPort TLS
                        TmpStr = GetItemValue(FileStr, "outboundporttls", OK)
                        ' This port is expected only when the device has both TLS and the
                        ' registration values.
                        If OK And IsDigitString(TmpStr) Then
                            ChanItem.OutboundPortTLS = CInt(Val(TmpStr))
                        ElseIf HasTLSAuth And HasRegVals Then

                            'Report values as needing updating if missing
                            ReadVals.NeedsUpdate = True
                        End If

                        '*********************************************************
                        '*** Item 31 - ValidateCert
                        TmpStr = GetItemValue(FileStr, "validatecert", OK)
                        If OK And Not String.IsNullOrWhiteSpace(TmpStr) Then
                            ChanItem.ValidateCert = StringToBool(TmpStr)
                        ElseIf HasTLSAuth Then

                            'Report values as needing updating if missing
                            ReadVals.NeedsUpdate = True
                        End If

                        '*********************************************************
                        '*** Item 32
                        TmpStr = GetItemValue(FileStr, "srtp", OK)

                        'SRTP
                        If OK And Not String.IsNullOrWhiteSpace(TmpStr) Then
                            ChanItem.SRTP = StringToBool(TmpStr)
                        ElseIf HasSRTP Then

                            'Report values as needing updating if missing
                            ReadVals.NeedsUpdate = True
                        End If

                        '**************************************************************
                        '*** Item 33
                        'EncryptMedia 
                        TmpStr = GetItemValue(FileStr, "encryptmedia", OK)
                        If OK And Not String.IsNullOrWhiteSpace(TmpStr) Then
                            ChanItem.EncryptMedia = StringToBool(TmpStr)
                        ElseIf HasSRTP Then

                            'Report values as needing updating if missing
                            ReadVals.NeedsUpdate = True
                        End If

                        '**************************************************************
                        '*** Item 34
                        'RingTimeout 
                        TmpStr = GetItemValue(FileStr, "ring_timeout", OK)
                        ' A ring timeout that is absent or not numeric keeps the InitDefaults
                        ' value and never flags the record.
                        If OK And IsDigitString(TmpStr) Then
                            ChanItem.RingTimeout = CInt(Val(TmpStr))
                        End If

                        '*** Item 35
                        TmpStr = GetItemValue(FileStr, "siprecvol", OK)
                        ' Volumes are checked with IsIntString, while ports use IsDigitString. A
                        ' value that fails the check keeps the default without a flag.
                        If OK AndAlso IsIntString(TmpStr) Then
                            ChanItem.SIPRecVol = CInt(Val(TmpStr))
                        End If

                        '*** Item 36
                        TmpStr = GetItemValue(FileStr, "sipxmtvol", OK)
                        If OK AndAlso IsIntString(TmpStr) Then
                            ChanItem.SIPXmtVol = CInt(Val(TmpStr))
                        End If

                        'Add this filled record to the list
                        SIPRecs.Add(ChanItem)

                    End If

                    '******************************************************
                    'Extension data
                    '******************************************************
                    If HasExt Then

                        ExtItem = New dbSIPExtension()
                        ' The extension defaults depend on the version, while channel and control
                        ' defaults take the channel number.
                        modDefaultVIP.InitDefaults(ExtItem, DevType, VersObj)
                        ExtItem.MacNum = MacNum


                        ExtItem.Channel = ChanNum
                        ' Each channel has exactly one extension, number 1. The audio group
                        ' records below use the same number.
                        ExtItem.ExtensionNum = 1
                        ExtItem.ExtensionID = ""
                        ExtItem.Description = ""

                        'Store Play
                        ExtItem.StorePlay = (Val(GetItemValue(FileStr, "storeplay")) <> 0)

                        'Play Count
                        PlayCnt = CInt(Val(GetItemValue(FileStr, "playcount")))
                        ' A missing value gives 0, so the count is clamped to at least 1 without
                        ' flagging an update.
                        If PlayCnt < 1 Then
                            PlayCnt = 1
                        End If
                        ExtItem.PlayCount = PlayCnt

                        'Announce All
                        ExtItem.AnnounceAll = (Val(GetItemValue(FileStr, "announceall")) <> 0)

                        'Override All
                        ExtItem.OverrideAll = (Val(GetItemValue(FileStr, "overrideall")) <> 0)
                        ' AnnounceAll and OverrideAll are never kept as True. Any True read from
                        ' the file is cleared and flags the record for re-upload.
                        If ExtItem.AnnounceAll Then

                            'Force value to clear this value and cause changes
                            ExtItem.AnnounceAll = False
                            ReadVals.NeedsUpdate = True

                        End If
                        If ExtItem.OverrideAll Then

                            'Force value to clear this value and cause changes
                            ExtItem.OverrideAll = False
                            ReadVals.NeedsUpdate = True

                        End If

                        'NightRing
                        TmpStr = GetItemValue(FileStr, "nightring")
                        If Len(TmpStr) > 0 Then
                            ExtItem.NightRing = StringToBool(TmpStr)
                        Else
                            ExtItem.NightRing = False
                        End If
                        ' This must run before the forced check. Turning the feature on here sets
                        ' no flag, and the forced check then finds NightRing already True and
                        ' skips its flag.
                        If ReadVals.UseDefaults And Not ExtItem.NightRing AndAlso
                                DEVINFO(DevType).HasSIPNightRingDefaultOn(VersObj) Then

                            'Turn feature back on if needs set to default for this version
                            ExtItem.NightRing = True

                        End If
                        If Not ExtItem.NightRing AndAlso
                                DEVINFO(DevType).HasSIPNightRingForced(FeatSet, VersObj) Then

                            'Turn feature back on if this version has required it
                            ExtItem.NightRing = True

                            'Report values as needing updating if not a sample device
                            If Not IsSample Then
                                ReadVals.NeedsUpdate = True
                            End If

                        End If

                        '**************************************************************
                        'Continuous Night Ring values
                        '**************************************************************
                        'Continuous Night Ring Group
                        ExtItem.NightRingGroup = GetItemValue(FileStr, "nightringpg")

                        'Continuous Night ring Tone
                        TmpStr = GetItemValue(FileStr, "nightringtone", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) AndAlso
                                IsDigitString(TmpStr) Then
                            ' The IsDigitString check keeps signs and letters away from CInt. A
                            ' digit string too long for an Integer still throws.
                            ExtItem.NightRingTone = CInt(TmpStr)
                        End If

                        'Night Ring Offset
                        TmpStr = GetItemValue(FileStr, "nightringoffset", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) AndAlso
                                IsIntString(TmpStr) Then
                            ExtItem.NightRingOffset = CInt(TmpStr)
                        End If

                        'PreAnnounce
                        TmpStr = GetItemValue(FileStr, "preannounce")
                        ' A key that is present but empty counts as missing here, because only Len
                        ' is tested.
                        If Len(TmpStr) > 0 Then

                            'Store and convert the value entered
                            ExtItem.PreAnnounce = (Val(TmpStr) <> 0)

                        Else

                            'If missing (not an empty value),
                            ExtItem.PreAnnounce = True

                            ' A missing value flags Advanced devices always and Basic devices only
                            ' when the version has the feature. Other levels are never flagged.
                            Select Case SIPLevel
                                Case SIPLevels.Basic
                                    '----------------------------------------
                                    'Default value is true for Basic mode
                                    'Flag as invalid if valid for this version
                                    '----------------------------------------
                                    If DEVINFO(DevType).SIPPreAnnBasic.HasFeature(VersObj) Then
                                        ReadVals.NeedsUpdate = True
                                    End If

                                Case SIPLevels.Advanced
                                    'Flag as invalid for Advanced mode
                                    ReadVals.NeedsUpdate = True
                            End Select

                        End If

                        ' This must follow both the NightRing resolution and the PreAnnounce
                        ' default. In Advanced mode with night ring, a missing PreAnnounce becomes
                        ' False and is flagged.
                        If SIPLevel = SIPLevels.Advanced Then

                            '********************************************************
                            'ADVANCED SIP MODE only:
                            'If Night Ring is enabled, then must also fix Pre-Announce,
                            ' Store Play and Play Count
                            '********************************************************
                            If ExtItem.NightRing Then
                                If ExtItem.PreAnnounce Then
                                    ExtItem.PreAnnounce = False
                                    ReadVals.NeedsUpdate = True
                                End If
                                If ExtItem.StorePlay Then
                                    ExtItem.StorePlay = False
                                    ReadVals.NeedsUpdate = True
                                End If
                                If ExtItem.PlayCount <> 1 Then
                                    ExtItem.PlayCount = 1
                                    ReadVals.NeedsUpdate = True
                                End If
                            End If
                        End If

                        '---------------------------------------------
                        'Call Forwarding Busy IP Address 
                        'If value is missing and was added this version, then
                        '    set to cause record to be marked as NeedsUpdate
                        '---------------------------------------------
                        TmpStr = GetItemValue(FileStr, "fwdbusy", OK)
                        ' An empty value that is present is kept. Only an absent key falls back to
                        ' the general file.
                        If OK Then
                            ExtItem.FwdBusy = TmpStr
                        Else

                            ExtItem.FwdBusy = ""

                            'If is device with possible value
                            '  Then cause record to be marked as NeedsUpdate
                            If DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj) Then
                                ReadVals.NeedsUpdate = True
                            End If

                            'Check for value in general file
                            KeyName = String.Format("callforwardbusy{0}", ChanNum)
                            TmpStr = GetItemValue(GeneralStr, KeyName, OK)
                            If OK Then
                                ExtItem.FwdBusy = TmpStr
                            End If
                        End If

                        '----------------------------------------------------------
                        'Ask Group Feature
                        '----------------------------------------------------------
                        TmpStr = GetItemValue(FileStr, "askgroup", OK)
                        ' A key that is present but empty leaves the default and sets no flag.
                        If Len(TmpStr) > 0 Then
                            ExtItem.AskGroup = StringToBool(TmpStr)

                        ElseIf Not OK Then

                            'If entry missing
                            '  If feature is expected to be present for this device type 
                            'AND this is the version where this field EXISTS
                            'This field will need to be updated once uploaded
                            If DEVINFO(DevType).SIPAskGroup.HasFeature(VersObj) Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If

                        '***************************************************************
                        'MAX CALLS VALUES
                        'MaxCalls 
                        TmpStr = GetItemValue(FileStr, "maxcalls", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            ExtItem.MaxCalls = CInt(Val(TmpStr))

                        End If
                        'Call Priority
                        TmpStr = GetItemValue(FileStr, "callpriority", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            ExtItem.CallPriority = CInt(Val(TmpStr))
                        End If

                        'Save completed record
                        ExtRecs.Add(ExtItem)
                    End If

                    '******************************************************
                    'SIP Control data
                    '******************************************************
                    If HasCtrl Then

                        CtrlItem = New dbSIPControl()
                        modDefaultVIP.InitDefaults(CtrlItem, ChanNum)
                        CtrlItem.MacNum = MacNum

                        '*** Item 1 - Passcode
                        TmpStr = GetItemValue(FileStr, "logo1", OK)
                        If OK Then
                            CtrlItem.PassCode = TmpStr
                        End If

                        '*** Item 2 - StartKey
                        TmpStr = GetItemValue(FileStr, "sipstartkey", OK)
                        If OK Then
                            CtrlItem.StartKey() = TmpStr
                        End If

                        '*** Item 3 - RelayKey
                        TmpStr = GetItemValue(FileStr, "siprelaykey", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            CtrlItem.RelayKey = TmpStr
                        End If

                        '*** Item 4 - RelayActivate
                        TmpStr = GetItemValue(FileStr, "siprelayactivatekey", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            CtrlItem.RelayActivate = TmpStr
                        End If

                        '*** Item 5 - RelayDeactivate
                        TmpStr = GetItemValue(FileStr, "siprelaydeactivatekey", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            CtrlItem.RelayDeactivate = TmpStr
                        End If

                        '*** Item 6 - SwitchKey
                        TmpStr = GetItemValue(FileStr, "sipswitchkey", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            CtrlItem.SwitchKey = TmpStr
                        End If

                        '*** Item 7 - SwitchActivate
                        TmpStr = GetItemValue(FileStr, "sipswitchactivatekey", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            CtrlItem.SwitchActivate = TmpStr
                        End If

                        '*** Item 8 - SwitchDeactivate
                        TmpStr = GetItemValue(FileStr, "sipswitchdeactivatekey", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) Then
                            CtrlItem.SwitchDeactivate = TmpStr
                        End If

                        '*** Item 9 - FirstKeyTimeout
                        TmpStr = GetItemValue(FileStr, "sipfirstkeytimeout", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) AndAlso
                                IsDigitString(TmpStr) Then
                            ' CInt is given the raw string, and the digit check comes first to
                            ' keep it from failing on non-numeric text.
                            CtrlItem.FirstKeyTimeout = CInt(TmpStr)
                        End If

                        '*** Item 10 - InterKeyTimeout
                        TmpStr = GetItemValue(FileStr, "sipinterkeytimeout", OK)
                        If OK AndAlso Not String.IsNullOrWhiteSpace(TmpStr) AndAlso
                                IsDigitString(TmpStr) Then
                            CtrlItem.InterKeyTimeout = CInt(TmpStr)
                        End If

                        '*** Validate values locally
                        CtrlItem.Validate(False, DefaultsSet)

                        'If defaults were set while validating, save the data
                        If DefaultsSet AndAlso Not DeviceInfo.IsSampleDevice(MacNum) Then
                            ReadVals.NeedsUpdate = True
                        End If

                        'Add completed record to list of records
                        CtrlRecs.Add(CtrlItem)
                    End If

                    '*** Get servers data
                    If Not ReadVals.MissingOnly Then

                        ' The list is reset so a failed call cannot leave the previous channel's
                        ' servers to be saved again.
                        TmpList = Nothing
                        ' A failed call clears Succeeded, but any entries it did return are still
                        ' saved.
                        If Not GetSIPServerValues(FileStr, TmpList) Then
                            Succeeded = False
                        End If

                        If TmpList IsNot Nothing AndAlso TmpList.Count > 0 Then

                            'Loop through returned items
                            For J = 0 To TmpList.Count - 1

                                'Save records for each record that exists
                                SvrItem = New dbSIPServer()
                                SvrItem.MacNum = MacNum
                                SvrItem.Channel = ChanNum
                                ' Server IDs are 1-based and follow the order returned, so the
                                ' third entry gets ServerID 3.
                                SvrItem.ServerID = J + 1

                                'Set value returned
                                SvrItem.ServerAddress = TmpList(J).ServerAddress
                                SvrItem.ServerPort = TmpList(J).ServerPort
                                SvrItem.ServerPortTLS = TmpList(J).ServerPortTLS

                                'Save completed record
                                ServerRecs.Add(SvrItem)
                            Next
                        End If
                    End If

                    'Get Audio Groups --------------------------------------
                    'Do not get groups if reading missing files only
                    If Not ReadVals.MissingOnly AndAlso SIPLevel = SIPLevels.Advanced Then

                        PageCount = 0 'no pages

                        'Get the number of pages listed in the file
                        PageCount = CInt(Val(GetItemValue(FileStr, "numpage")))

                        'Clear list values
                        AllowedGroups.Clear()

                        'If there are pages, then check for each of them
                        If PageCount > 0 Then

                            ' Keys "page1" through "pageN" are read. A missing, non-digit or
                            ' repeated entry is skipped, and the loop goes on to the next one.
                            For J = 1 To PageCount
                                GroupNum = ""
                                GroupNum = GetItemValue(FileStr, "page" & J)

                                'If page is indicated and is new value then add it to list
                                If Len(GroupNum) > 0 AndAlso IsDigitString(GroupNum) AndAlso
                                        Not AllowedGroups.Contains(GroupNum) Then

                                    'Add group to list to prevent duplicates
                                    AllowedGroups.Add(GroupNum)

                                    'Save record to list of records
                                    GroupItem = New dbSIPAudioGroup()
                                    GroupItem.MacNum = MacNum
                                    GroupItem.Channel = ChanNum
                                    GroupItem.ExtensionNum = 1
                                    GroupItem.GroupID = GroupNum
                                    GroupRecs.Add(GroupItem)

                                End If
                            Next
                        End If

                    End If

                End If
            Next

            'No fatal errors, so everything read OK
            Return Succeeded

        Catch Ex As Exception
            ' Records added before the exception stay in the output lists, but the result is
            ' False.
            Trace.WriteLine(Ex.ToString)
            Return False
        End Try
    End Function

End Class
