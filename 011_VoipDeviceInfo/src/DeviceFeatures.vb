''' <summary>
''' Holds the capability profile of one device model: plain flags and enum settings, plus one
''' FeatureVers per feature that callers test against a FeatureSet and a firmware Version. The
''' read-only properties fold stored flags and enums into a single answer. The Allow, Has, Use and
''' Get methods chain several HasFeature checks, usually behind a gate on a flag or on PropType,
''' SIPLevel, OneWayMode or TimeLevel. Several getters hide their stored value behind an enabling
''' flag and return a fresh empty FeatureVers or False while that flag is off. Most query methods
''' catch exceptions, write them to Trace and return False or a default, so callers get a negative
''' answer instead of an error.
''' </summary>
Public Class DeviceFeatures

    Public Property DevType As Integer
    Public Property DeviceVisible As Boolean
    Public Property AllowChannelAutoDestMatch As Boolean
    ''' <summary>
    ''' AllowChannelSizeExt and AllowChannelSizeMax are the two steps GetChannelSizeInfo walks, Ext
    ''' first and then Max. The constructor calls SetAllVersion on both, rather than giving them a
    ''' feature type.
    ''' </summary>
    Public Property AllowChannelSizeExt As FeatureVers
    Public Property AllowChannelSizeMax As FeatureVers
    Public Property AllowFullSyslog As Boolean
    Public Property AllowProgramFirmware As Boolean
    Public Property AllowShutdown As Boolean
    Public Property AllowWebConfig As Boolean
    Public Property AltBinDir As String
    ''' <summary>
    ''' Together with ComboInputConfig, this selects MultiConfig in GetInputConfigStyle and clears
    ''' the auto-destination for every channel in ChannelHasAutoDest. Both of those checks are made
    ''' only when a non-null FeatureSet is passed.
    ''' </summary>
    Public Property AltInputConfig As FeatureVers
    Public Property AudioStatus As FeatureVers
    Public Property AutoDestItem As Boolean
    Public Property AutoDestLookup As Boolean
    Public Property AutoDTMFDes As FeatureVers
    ''' <summary>
    ''' Starting value for GetAddrStyle. The default is Unlimited, and in that case GetAddrStyle
    ''' returns it without consulting FullAddrStyle.
    ''' </summary>
    Public Property BaseAddrStyle As DeviceEnums.AddrStyles
    Public Property BoxList As FeatureVers
    Public Property BoxListIP As FeatureVers
    Public Property BoxNameAsHost As Boolean
    Public Property BoxNameLen As Integer
    Public Property CACert_Main As FeatureVers
    Public Property CallStatus_Main As FeatureVers
    Public Property CallStatus_Display As FeatureVers
    Public Property CallStatus_EndPoint As FeatureVers
    Public Property CanBeSupervised As Boolean
    Public Property CanDetachInputs As FeatureVers
    Public Property CardInfo As VCSDevice.VCSCardInfo
    Public Property ChannelAutoAnswer As FeatureVers
    Public Property ChannelAutoDTMF As FeatureVers
    Public Property ChannelLongDTMF As FeatureVers
    Public Property ChannelAuxInput As FeatureVers
    Public Property ChannelAuxLimits As Boolean
    Public Property ChannelDescLen As Integer
    Public Property ChannelDisableSpeaker As FeatureVers
    Public Property ChannelDTMFTone As FeatureVers
    Public Property ChannelFwdNoAnswer As FeatureVers
    Public Property ChannelIncompleteMsg As FeatureVers
    Public Property ChannelNoFwdTimeout As FeatureVers
    ''' <summary>
    ''' ChannelRecVol and ChannelXmtVol feed ChannelVolumes, which takes the earlier usable version
    ''' of the pair. They also feed the version-only branch of HasVolume, which is used when the
    ''' FeatureSet does not support GB_VolumeControls.
    ''' </summary>
    Public Property ChannelRecVol As FeatureVers
    Public Property ChannelXmtVol As FeatureVers
    Public Property ChannelPaging As FeatureVers
    Public Property ChannelPreAnnounce As FeatureVers
    Public Property ChannelRingbackTone As FeatureVers
    Public Property ChannelSecAutoDest As FeatureVers
    Public Property ChannelSupervise As FeatureVers
    ''' <summary>
    ''' Channel numbers allowed an auto-destination. ChannelHasAutoDest treats Nothing or an empty
    ''' list as allowing every channel, so adding a single entry narrows the set from all channels
    ''' to just that one.
    ''' </summary>
    Public Property ChannelsWithAutoDest As List(Of Integer)
    Public Property ChannelTimers As FeatureVers
    Public Property Cistera As FeatureVers
    Public Property ClockInfo As Boolean
    Public Property Codecs_G722 As FeatureVers
    Public Property Codecs_G711_G722 As FeatureVers
    Public Property CodeList As FeatureVers
    Public Property CodeTranslation As FeatureVers
    Public Property ComboInputConfig As FeatureVers
    ''' <summary>
    ''' Read by AllowRecovery, AlwaysSecureComm, AllowTarUpdates, HasDHCPRuntime and
    ''' UploadFilesPossible. The constructor does not assign it, so it keeps whatever value the
    ''' caller sets.
    ''' </summary>
    Public Property CommSettings As DeviceEnums.COMM_SETTINGS
    Public Property DefaultCallTimer As Integer
    Public Property DefaultDHCP As FeatureVers
    Public Property DefaultDirectCtrlSense As Integer
    Public Property DefaultIdleTimeout As Integer
    Public Property DefaultNtpOrder As DeviceEnums.NtpOrders
    Public Property DefaultPrivacyTone As Boolean
    Public Property DevCert_CSR As FeatureVers
    Public Property DevCert_Main As FeatureVers
    Public Property DevSuper_Main As FeatureVers
    Public Property DevSuper_CodeMode As FeatureVers
    Public Property DevSuper_IPMode As FeatureVers
    Public Property DialCodesRequired As Boolean
    Public Property DialToneType As FeatureVers
    Public Property DisableCallQueue As FeatureVers
    Public Property DoorTime As FeatureVers
    Public Property DoorTimeExt As FeatureVers
    Public Property DualVolumeControl As FeatureVers
    Public Property EncryptComms As FeatureVers
    Public Property ExcludeFromCache As Boolean
    Public Property ExcludeFromCodeList As Boolean '''' this is just a dummy for now
    Public Property ExcludeFromGlobalVolumes As Boolean
    Public Property Ext848Values As FeatureVers
    Public Property ExtSuperList As FeatureVers
    ''' <summary>
    ''' When True, both AllowClearDNS and HasDHCPRuntime report False, whatever the shell, DHCP or
    ''' directory settings are.
    ''' </summary>
    Public Property FixedNetwork As Boolean
    Public Property FirmExtDelays As Boolean
    Public Property FlashGroups As FeatureVers
    Public Property FlashOnCalls As FeatureVers
    ''' <summary>
    ''' FlashersPossible only compares this against None, so every other style counts as having
    ''' flashers. The constructor default is None.
    ''' </summary>
    Public Property FlashStyle As DeviceEnums.FlashStyles
    Public Property Fmt24Hour As FeatureVers
    Public Property ForceCommCheck As Boolean
    Public Property ForceDoorUnlock As Boolean
    Public Property ForceGroupAutoDTMF As Boolean
    ''' <summary>
    ''' Used only by GetAddrStyle, through its version-only HasFeature overload, to promote a
    ''' limited BaseAddrStyle to Unlimited.
    ''' </summary>
    Public Property FullAddrStyle As FeatureVers
    Public Property FullDuplex As FeatureVers
    Public Property FXOOutOrig As FeatureVers
    Public Property FXOOutVolume As FeatureVers
    Public Property GMCastActive As FeatureVers
    Public Property GlobalMemState As DeviceEnums.GlobalMemStates
    Public Property GlobalPageVol As FeatureVers
    Public Property GroundSuper_Main As FeatureVers
    Public Property GroupMemList As FeatureVers
    Public Property GroupMulticast As FeatureVers
    Public Property HalfDuplex As FeatureVers
    ''' <summary>
    ''' Master switch for ChannelHasAutoDest. While this is False, neither the channel list nor the
    ''' input-config features are consulted, and the method returns False.
    ''' </summary>
    Public Property HasChannelAutoDest As Boolean
    Public Property HasChannelCID As Boolean
    Public Property HasChannelCodec As Boolean
    Public Property HasChannelDNDOverride As Boolean
    Public Property HasChannelFwdBusy As Boolean
    Public Property HasChannelPrivacyTone As Boolean
    Public Property HasChannelVOX As Boolean
    Public Property HasCIDRinging As Boolean
    Public Property HasControlGroups As Boolean
    Public Property HasCpuInfo As Boolean
    Public Property HasEngrInfo As Boolean
    Public Property HasFailover As Boolean
    ''' <summary>
    ''' Gates the GroupMembers and HasGroupCtrl getters, and is the first check in HasGroupAutoDTMF
    ''' and HasGroupAutoSIP. While it is False, those getters return an empty FeatureVers and False.
    ''' </summary>
    Public Property HasGroupCache As Boolean
    Public Property HasNortel As Boolean
    Public Property HasSacFile As Boolean
    Public Property HasSerialCards As Boolean
    Public Property HasSerialProps As Boolean
    ''' <summary>
    ''' Gates the StrobeAdvanced and StrobePriority getters. HasSIPNightRingDefaultOn and
    ''' HasSIPNightRingForced read StrobeAdvanced, so this flag also decides those two night-ring
    ''' answers.
    ''' </summary>
    Public Property HasStrobeProps As Boolean
    Public Property HasSyslog As Boolean
    Public Property HasSyslogHistory As Boolean
    Public Property HasULawFiles As Boolean
    Public Property HasVideo As Boolean
    Public Property HasVMInfo As Boolean
    Public Property HideSample As Boolean
    Public Property IC_ColorPriority As FeatureVers
    Public Property IC_DNSSrv As FeatureVers
    Public Property IC_Main As FeatureVers
    Public Property IC_Manual As FeatureVers
    Public Property IC_NtpOnly As FeatureVers
    Public Property IC_RtpTimeout As FeatureVers
    Public Property IC_SignFontColor As FeatureVers
    Public Property IC_SIPSupport As FeatureVers
    Public Property IC_SnmpTraps As FeatureVers
    Public Property IC_TimeCtrl As FeatureVers
    Public Property IGMPKeepAlive As FeatureVers
    Public Property IgnoresCodes As Boolean
    ''' <summary>
    ''' Read by HasDHCPRuntime and Allow_Ntp_Order. Setting it to True makes both return False.
    ''' </summary>
    Public Property IgnoresDHCP As Boolean
    Public Property IgnoresDNS As Boolean
    Public Property IgnoresFeatFile As Boolean
    Public Property IgnoresHostName As Boolean
    Public Property IgnoresPropVals As Boolean
    Public Property InputCallAnswer As FeatureVers
    Public Property InputDND As FeatureVers
    Public Property InputFuncDefault As Integer
    Public Property InputGroupSelect As FeatureVers
    Public Property InputLockdown As FeatureVers

    Public Property InputPushToPage As FeatureVers

    Public Property InputSiteManager As FeatureVers
    Public Property InputState As DeviceEnums.InputStates
    Public Property InputSuper_GB As FeatureVers
    Public Property InputSuper_Main As FeatureVers
    Public Property Inputs_BootDelay As FeatureVers
    Public Property Inputs_IgnoreBoot As FeatureVers
    Public Property Inputs_SIPFwdRequest As FeatureVers
    Public Property Inputs_ValidityDelay As FeatureVers
    Public Property Inputs_VolumeUpDown As FeatureVers
    Public Property IODialCode As FeatureVers
    Public Property KnownSet As FeatureSet
    Public Property LedCtrl As FeatureVers
    Public Property LimitCtrlGroups As Boolean
    Public Property LineOutToggle As FeatureVers
    Public Property LineSuper_Main As FeatureVers
    Public Property LineSuper_Self As FeatureVers
    Public Property LiveTimeAdjust As FeatureVers
    Public Property LLMNR As FeatureVers
    Public Property LockdownList As FeatureVers
    ''' <summary>
    ''' HasLogLevel reports False only for None. The constructor default is Basic, so a freshly
    ''' built instance reports True.
    ''' </summary>
    Public Property LogLevelStyle As DeviceEnums.LogLevelStyles
    Public Property LSSCtrlFunction As Boolean
    Public Property LSSCtrlTimeout As Boolean
    Public Property LSSDevice As Boolean
    Public Property LSSDisableOnAC As Boolean
    Public Property LSSEvacAll As Boolean
    Public Property LSSFirePanel As Boolean
    Public Property LSSKeyDisable As Boolean
    Public Property LSSMainAccessory As Global.VoipDeviceInfo.LSSDevice.LSSAccessoryTypes
    Public Property LSSMainAudioMonitor As Boolean
    Public Property LSSPulseRelay As Boolean
    Public Property LSSStopOnPage As Boolean
    Public Property LSSTamperSwitch As Boolean
    Public Property LSSTrackSilence As Boolean
    Public Property MaxStorePlay As Integer
    Public Property MCLoopBlocking As FeatureVers
    Public Property MQTT_Main As FeatureVers
    Public Property NeedsFirmware As Boolean
    Public Property NtpMultiServers As FeatureVers
    Public Property NtpOverride As FeatureVers
    Public Property OneWayFlag As FeatureVers
    Public Property OneWayGlobal As Boolean
    ''' <summary>
    ''' Read by three checks with different needs: AllowLineOutToggle needs None, AllowOneWayToggle
    ''' needs Dual, and AllowStealthMode accepts anything except FixedOW.
    ''' </summary>
    Public Property OneWayMode As DeviceEnums.OneWayModes
    Public Property OutputFilter As FeatureVers
    Public Property OverrideOrigPage As FeatureVers
    Public Property PageOnlyChans As FeatureVers
    Public Property PasswdAsksCurrent As Boolean
    Public Property PasswdMsg As FeatureVers
    Public Property Polycom As FeatureVers
    ''' <summary>
    ''' Selects the model family. It drives InputStyle, RelayStyle, NtpCorrectType and
    ''' UseHybridPropsRec, and the UPI branches of the group auto-DTMF and auto-SIP checks,
    ''' UseSIPAutoDest and UploadFilesPossible. The default is None.
    ''' </summary>
    Public Property PropType As DeviceEnums.PropTypes
    Public Property RealTimeVolume As FeatureVers
    Public Property RelayCtl As FeatureVers
    Public Property RelayCtlReset As Boolean
    Public Property RelayDtmfConfig As FeatureVers
    Public Property RelayFailThreshold As FeatureVers
    Public Property RelayFollowDTMF As FeatureVers
    Public Property RelayFuncDefault As Integer
    Public Property RelayPriority As FeatureVers
    Public Property RelaySchedule As FeatureVers
    Public Property ResetACKRequired As Boolean
    Public Property ResetMsgAllowed As FeatureVers
    Public Property RingTones As FeatureVers
    ''' <summary>
    ''' AllowMCLoopBlocking checks the loop-blocking feature only when this is True.
    ''' </summary>
    Public Property RouterVals As Boolean
    Public Property ScopeDefs As FeatureVers
    Public Property SecondarySpeaker As FeatureVers
    Public Property SecureAcceptInsecure As FeatureVers
    Public Property SecureDest As FeatureVers
    Public Property SecureSource As FeatureVers
    Public Property SecureDest_Legacy As FeatureVers
    Public Property SecureSource_Legacy As FeatureVers
    Public Property SeparateHost As FeatureVers
    Public Property ServerInputs As FeatureVers
    Public Property SetSysTimeVal As FeatureVers
    Public Property SetupPortType As DeviceEnums.SetupPortTypes
    ''' <summary>
    ''' Required by AllowClearDNS, AllowTarUpdates and UploadFilesPossible. Each of them returns
    ''' False without further checks when this is off.
    ''' </summary>
    Public Property ShellEnabled As Boolean
    ''' <summary>
    ''' AllowRecovery refuses recovery for ShowOnly models, unless the earlier UseTcpFTP check has
    ''' already refused it.
    ''' </summary>
    Public Property ShowOnly As Boolean
    Public Property Sign_Main As FeatureVers
    Public Property Sign_ClockColor As FeatureVers
    Public Property Sign_ClockFormat As FeatureVers
    Public Property Sign_EcoMode As FeatureVers
    Public Property Sign_FixedBrightness As FeatureVers
    Public Property Sign_Language As FeatureVers
    Public Property Sign_LightSensor As FeatureVers
    Public Property Sign_MaxBrightness As FeatureVers
    Public Property Sign_TimedBrightness As FeatureVers
    Public Property SignCD_Main As FeatureVers
    Public Property SignCD_Relay As FeatureVers
    Public Property SingleClearDNS As Boolean
    Public Property SIPActive As FeatureVers
    Public Property SIPAddressList As FeatureVers
    Public Property SIPAnalogFailover As FeatureVers
    Public Property SIPAskGroup As FeatureVers
    Public Property SIPAutoDest As FeatureVers
    Public Property SIPAutoDTMF As FeatureVers
    Public Property SIPBackups As FeatureVers
    Public Property SIPBusyVals As FeatureVers
    Public Property SIPCallerID As FeatureVers
    Public Property SIPCallPriority As FeatureVers
    Public Property SIPChannelMapping As FeatureVers
    Public Property SIPControl As FeatureVers
    Public Property SIPCtrlTimers As FeatureVers
    Public Property SIPEngConvert As FeatureVers
    Public Property SIPEnhanced As FeatureVers
    Public Property SIPBasicChannels As Integer
    Public Property SIPEnhancedChannels As Integer
    Public Property SIPExternIP As FeatureVers
    Public Property SIPIntercomFwd As FeatureVers
    ''' <summary>
    ''' A value of None hides SIPAddressItem and fails AllowSIPAnalogFailover. The night-ring checks
    ''' need exactly Basic, so any other non-None level also fails them.
    ''' </summary>
    Public Property SIPLevel As DeviceEnums.SIPLevels
    Public Property SIPModeTrunk As FeatureVers
    Public Property SIPMultiCall As FeatureVers
    Public Property SIPNightRingEnhanced As FeatureVers
    Public Property SIPNightRingStandard As FeatureVers
    Public Property SIPNightRingOffset As FeatureVers
    Public Property SIPNightRingTone As FeatureVers
    Public Property SIPOptTimers As FeatureVers
    Public Property SIPOutputOnly As Boolean
    Public Property SIPPreAnnBasic As FeatureVers
    Public Property SIPRegStatus As FeatureVers
    Public Property SIPRegVals As FeatureVers
    Public Property SIPRelayTone As FeatureVers
    Public Property SIPRingTimeout As FeatureVers
    Public Property SIPSecAutoDest As FeatureVers
    ''' <summary>
    ''' Version-only gate (no FeatureSet) shared by AllowSIPAnalogFailover and the SIP night-ring
    ''' checks. It is always tested after the SIPLevel condition.
    ''' </summary>
    Public Property SIPSettings As FeatureVers
    Public Property SIP_SRTP As FeatureVers
    Public Property SIP_TcpTransport As FeatureVers
    Public Property SIP_TLSTransport As FeatureVers
    Public Property SIPTransVisible As FeatureVers
    Public Property SIPTrunkDialCode As FeatureVers
    Public Property SIPTrunkMultiDest As FeatureVers
    Public Property SIPVolumes As FeatureVers
    Public Property SIPVOXSilence As FeatureVers
    Public Property SNMP_Main As FeatureVers
    Public Property SpeakerType As FeatureVers
    ''' <summary>
    ''' In UseGlobalDoorTime this passes only with at least one relay. ForceDoorUnlock is checked
    ''' first and needs no relays.
    ''' </summary>
    Public Property SplitDoorUnlock As Boolean
    Public Property StartupRevType As DeviceEnums.StartupRevTypes
    ''' <summary>
    ''' Full and Used each have their own Has property, and HasStaticCache is True for either one.
    ''' The default is None.
    ''' </summary>
    Public Property StaticCacheType As DeviceEnums.CacheTypes
    Public Property StealthMode As FeatureVers
    Public Property StoresLastUpdate As FeatureVers
    Public Property StunServer As FeatureVers
    Public Property SuperRelayDelay As FeatureVers
    Public Property SynApps_Main As FeatureVers
    Public Property SynApps_Input As FeatureVers
    Public Property SyslogTcp As FeatureVers
    Public Property TalkbackVals As FeatureVers
    Public Property ThreatLevels As FeatureVers
    ''' <summary>
    ''' None disables both HasTimeSettings and NtpCorrectType. ServerOnly defers HasTimeSettings to
    ''' the TimeServerOnly version check. The default is Offsets, which HasTimeSettings accepts
    ''' outright.
    ''' </summary>
    Public Property TimeLevel As DeviceEnums.TimeLevels
    ''' <summary>
    ''' TimePosixPossible uses only FeaturePossible on this. TimePosixSupported also parses the
    ''' caller's revision string and checks it against this.
    ''' </summary>
    Public Property TimePosixByRev As FeatureVers
    Public Property TimeServerOnly As FeatureVers
    Public Property TimeZoneAdjust As Boolean
    Public Property UpdateNeedsCards As Boolean
    ''' <summary>
    ''' Selects the Type848 input and relay styles, but only when PropType has not already chosen
    ''' Hybrid, Admin or ClockGW. AllowVPH also requires it, and through AllowVPH so do
    ''' AllowChannelCID and AllowParentTypeByFeature.
    ''' </summary>
    Public Property Use848Values As Boolean
    Public Property UseAltSSHPort As FeatureVers
    Public Property UseDebugPorts As FeatureVers
    Public Property UseHuntGroups As Boolean
    Public Property UseInputConfig As FeatureVers
    Public Property UseSchedInfo As Boolean
    Public Property UseValNetInfo As Boolean
    Public Property UseVolumeOffsets As Boolean
    Public Property ValGateway_Main As FeatureVers
    Public Property ValGateway_AutoDTMF As FeatureVers
    Public Property VersionInfo As FeatureVers
    Public Property VLAN_Main As FeatureVers
    Public Property VLAN_Static As FeatureVers
    Public Property VLAN_DHCP As FeatureVers
    Public Property VLAN_LLDP As FeatureVers
    Public Property VoxRelay As FeatureVers
    Public Property VPH_Main As FeatureVers
    Public Property Web_Main As FeatureVers
    Public Property Web_HashedPass As FeatureVers
    Public Property Web_Https As FeatureVers
    Public Property WebStatus As FeatureVers
    Public Property WiFi_Main As FeatureVers
    Public Property WiFi_AP As FeatureVers
    Public Property WindowsPlatform As Boolean

    ''' <summary>
    ''' Explicit backing fields for the GroupMembers, StrobeAdvanced and StrobePriority properties.
    ''' Their getters return a new empty FeatureVers instead of the stored one when the enabling
    ''' flag is off or the field is Nothing.
    ''' </summary>
    Private _GroupMembers As FeatureVers
    Private _StrobeAdvanced As FeatureVers
    Private _StrobePriority As FeatureVers
    ''' <summary>
    ''' These three Booleans keep whatever the setter wrote. Each getter returns the stored value
    ''' only while its gating setting allows it, so setting a value has no visible effect until the
    ''' gate opens.
    ''' </summary>
    Private _HasGroupCtrl As Boolean
    Private _HasNortelProps As Boolean
    Private _SIPAddressItem As Boolean

    ''' <summary>
    ''' True only when the network is not fixed and the shell is enabled. For example, FixedNetwork
    ''' True gives False even with ShellEnabled True.
    ''' </summary>
    Public ReadOnly Property AllowClearDNS As Boolean
        Get
            Dim MyReturn As Boolean = False
            If (Not _FixedNetwork) Then
                If (_ShellEnabled) Then
                    MyReturn = True
                End If
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' Refused when CommSettings.UseTcpFTP is set or the model is ShowOnly; every other combination
    ''' allows recovery. The TCP check comes first, so ShowOnly is never read for a TCP device.
    ''' </summary>
    Public ReadOnly Property AllowRecovery As Boolean
        Get
            '' need to make sure this link is accessible to windows platform
            Dim MyReturn As Boolean = False
            If (_CommSettings.UseTcpFTP) Then ''IMX uses TCP
                MyReturn = False
            ElseIf (ShowOnly) Then  ''ABij devices same as IMX
                MyReturn = False
            Else
                MyReturn = True
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' Requires the shell plus temp and storage directories that are both non-blank and different.
    ''' StrComp with CompareMethod.Binary is case-sensitive, so "/tmp" and "/TMP" count as different
    ''' and allow updates, while identical paths refuse them.
    ''' </summary>
    Public ReadOnly Property AllowTarUpdates As Boolean
        Get
            Dim MyReturn As Boolean = False
            Dim TmpDir As String
            Dim StorDir As String
            If (ShellEnabled) Then
                TmpDir = CommSettings.TempDir
                StorDir = CommSettings.StorageDir
                If (Not String.IsNullOrWhiteSpace(TmpDir)) Then
                    If (Not String.IsNullOrWhiteSpace(StorDir)) Then
                        If (StrComp(TmpDir, StorDir, CompareMethod.Binary) <> 0) Then
                            MyReturn = True
                        End If
                    End If
                End If
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' The parameterless form passes String.Empty as the platform tag to the overload below and
    ''' returns its result.
    ''' </summary>
    Public ReadOnly Property AlwaysSecureComm As Boolean
        ''' <summary>
        ''' basic interface - probably don't need this anymore
        ''' </summary>
        Get
            Return AlwaysSecureComm(String.Empty)
        End Get
    End Property
    ''' <summary>
    ''' determines if always secure communications are used - no choice
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property AlwaysSecureComm(ByVal PlatformTag As String) As Boolean
        Get
            ' Any one of four conditions is enough: SecureFTP, SecureOnly, UseTcpFTP, or
            ' DeviceInfo.IsNextGenPlatform for the tag. The three CommSettings checks run first,
            ' so the platform lookup happens only when none of them holds.
            Dim MyReturn As Boolean = False
            If (_CommSettings.SecureFTP) Then
                MyReturn = True
            ElseIf (_CommSettings.SecureOnly) Then
                MyReturn = True
            ElseIf (_CommSettings.UseTcpFTP) Then
                MyReturn = True
            ElseIf (DeviceInfo.IsNextGenPlatform(PlatformTag)) Then
                MyReturn = True
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' Builds a FeatureVers from the earlier of the receive and transmit volume versions, skipping
    ''' a side whose feature is not possible. For example, receive 2.1 and transmit 2.3 give 2.1,
    ''' and only transmit possible at 3.0 gives 3.0. When neither is possible the result is a
    ''' default FeatureVers. A new object is built on every read.
    ''' </summary>
    Public ReadOnly Property ChannelVolumes As FeatureVers
        Get
            Dim RecVol As Version = Nothing
            Dim XmtVol As Version = Nothing
            Dim MyReturn As FeatureVers = Nothing
            If (Me.ChannelRecVol.FeaturePossible()) Then
                RecVol = Me.ChannelRecVol.GetVersion()
            End If
            If (Me.ChannelXmtVol.FeaturePossible()) Then
                XmtVol = Me.ChannelXmtVol.GetVersion()
            End If
            If ((RecVol Is Nothing) And (XmtVol Is Nothing)) Then
                MyReturn = New FeatureVers()
            ElseIf ((Not RecVol Is Nothing) And (XmtVol Is Nothing)) Then
                MyReturn = New FeatureVers(RecVol)
            ElseIf ((RecVol Is Nothing) And (Not XmtVol Is Nothing)) Then
                MyReturn = New FeatureVers(XmtVol)
            ElseIf (RecVol.CompareTo(XmtVol) <= 0) Then
                MyReturn = New FeatureVers(RecVol)
            Else
                MyReturn = New FeatureVers(XmtVol)
            End If
            Return MyReturn
        End Get
    End Property
    Public ReadOnly Property FlashersPossible As Boolean
        Get
            If (_FlashStyle = DeviceEnums.FlashStyles.None) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the stored FeatureVers only while HasGroupCache is True and a value
    ''' exists. Otherwise it returns a new empty FeatureVers, and changes made to that temporary
    ''' object are lost. The setter stores its value even while the cache flag is off, and that
    ''' value appears once the flag is turned on.
    ''' </summary>
    Public Property GroupMembers As FeatureVers
        Get
            If (_HasGroupCache = True And _GroupMembers IsNot Nothing) Then
                Return _GroupMembers
            Else
                Return New FeatureVers()
            End If
        End Get
        Set(ByVal value As FeatureVers)
            _GroupMembers = value
        End Set
    End Property
    ''' <summary>
    ''' Needs DHCP not ignored, a network that is not fixed, and a non-blank CommSettings.TempDir. A
    ''' TempDir of only whitespace counts as blank, so it gives False.
    ''' </summary>
    Public ReadOnly Property HasDHCPRuntime As Boolean
        Get
            Dim MyReturn As Boolean = False
            If (_IgnoresDHCP = False) Then
                If (_FixedNetwork = False) Then
                    If (Not String.IsNullOrWhiteSpace(CommSettings.TempDir)) Then
                        MyReturn = True
                    End If
                End If
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' The stored value is visible only while HasGroupCache is True; otherwise the getter returns
    ''' False.
    ''' </summary>
    Public Property HasGroupCtrl As Boolean
        Get
            If (_HasGroupCache = True) Then
                Return _HasGroupCtrl
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _HasGroupCtrl = value
        End Set
    End Property
    Public ReadOnly Property HasLogLevel As Boolean
        Get
            If (_LogLevelStyle = DeviceEnums.LogLevelStyles.None) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' determines display of Nortel related info - shouldn't be needed anymore
    ''' </summary>
    ''' <value></value>
    Public Property HasNortelProps As Boolean
        Get
            If (_HasNortel = True) Then
                Return _HasNortelProps
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _HasNortelProps = value
        End Set
    End Property
    ''' <summary>
    ''' Exact match on Full; a Used cache gives False here even though HasStaticCache reports True
    ''' for it.
    ''' </summary>
    Public ReadOnly Property HasFullCache As Boolean
        Get
            If (_StaticCacheType = DeviceEnums.CacheTypes.Full) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property HasUsedCache As Boolean
        Get
            If (_StaticCacheType = DeviceEnums.CacheTypes.Used) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' True for Full or Used, which is exactly when HasFullCache or HasUsedCache is True.
    ''' </summary>
    Public ReadOnly Property HasStaticCache As Boolean
        Get
            If ((_StaticCacheType = DeviceEnums.CacheTypes.Full) Or (_StaticCacheType = DeviceEnums.CacheTypes.Used)) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' A TimeLevel of None gives None first. After that, ClockGW maps to Interval, Hybrid and RCA
    ''' map to TimeBased, and every other PropType gives None. With the constructor defaults
    ''' (TimeLevel Offsets, PropType None) the result is None.
    ''' </summary>
    Public ReadOnly Property NtpCorrectType As DeviceEnums.NtpCorrectTypes
        Get
            Dim MyReturn As DeviceEnums.NtpCorrectTypes = DeviceEnums.NtpCorrectTypes.None
            If (Me.TimeLevel <> DeviceEnums.TimeLevels.None) Then
                If (Me.PropType = DeviceEnums.PropTypes.ClockGW) Then
                    MyReturn = DeviceEnums.NtpCorrectTypes.Interval
                ElseIf (Me.PropType = DeviceEnums.PropTypes.Hybrid Or Me.PropType = DeviceEnums.PropTypes.RCA) Then
                    MyReturn = DeviceEnums.NtpCorrectTypes.TimeBased
                End If
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' The tests run in order: PropType Hybrid, Admin, ClockGW, then Use848Values, with Standard as
    ''' the fallback. So a Hybrid model with Use848Values set still reports HybridCPU. RelayStyle
    ''' below follows the same ladder.
    ''' </summary>
    Public ReadOnly Property InputStyle As DeviceEnums.InputStyles
        Get
            If (Me.PropType = DeviceEnums.PropTypes.Hybrid) Then
                Return DeviceEnums.InputStyles.HybridCPU
            ElseIf (Me.PropType = DeviceEnums.PropTypes.Admin) Then
                Return DeviceEnums.InputStyles.HybridAdmin
            ElseIf (Me.PropType = DeviceEnums.PropTypes.ClockGW) Then
                Return DeviceEnums.InputStyles.ClockGW
            ElseIf (Me.Use848Values = True) Then
                Return DeviceEnums.InputStyles.Type848
            End If
            Return DeviceEnums.InputStyles.Standard
        End Get
    End Property
    ''' <summary>
    ''' Uses the same precedence as InputStyle. UseLocalDoorTime and UseLocalRelayTone need this to
    ''' be Standard, so a Hybrid, Admin, ClockGW or Type848 model fails both of them.
    ''' </summary>
    Public ReadOnly Property RelayStyle As DeviceEnums.RelayStyles
        Get
            If (Me.PropType = DeviceEnums.PropTypes.Hybrid) Then
                Return DeviceEnums.RelayStyles.HybridCPU
            ElseIf (Me.PropType = DeviceEnums.PropTypes.Admin) Then
                Return DeviceEnums.RelayStyles.HybridAdmin
            ElseIf (Me.PropType = DeviceEnums.PropTypes.ClockGW) Then
                Return DeviceEnums.RelayStyles.ClockGW
            ElseIf (Me.Use848Values = True) Then
                Return DeviceEnums.RelayStyles.Type848
            End If
            Return DeviceEnums.RelayStyles.Standard
        End Get
    End Property
    ''' <summary>
    ''' determines if a single IP address field is used (if true) or an address:port field is used (if false)
    ''' </summary>
    ''' <value></value>
    Public Property SIPAddressItem As Boolean
        Get
            ' A SIPLevel of None hides the stored value and the getter returns False.
            If (Me.SIPLevel = DeviceEnums.SIPLevels.None) Then
                Return False
            End If
            Return _SIPAddressItem
        End Get
        Set(ByVal value As Boolean)
            _SIPAddressItem = value
        End Set
    End Property
    ''' <summary>
    ''' Masked like GroupMembers, but gated by HasStrobeProps. HasSIPNightRingDefaultOn and
    ''' HasSIPNightRingForced test this getter, so clearing HasStrobeProps also clears those two
    ''' results.
    ''' </summary>
    Public Property StrobeAdvanced As FeatureVers
        Get
            If (_HasStrobeProps = True And _StrobeAdvanced IsNot Nothing) Then
                Return _StrobeAdvanced
            Else
                Return New FeatureVers()
            End If
        End Get
        Set(ByVal value As FeatureVers)
            _StrobeAdvanced = value
        End Set
    End Property
    ''' <summary>
    ''' Masked by HasStrobeProps in the same way. The constructor builds this backing instance with
    ''' a feature type, while StrobeAdvanced gets a parameterless one.
    ''' </summary>
    Public Property StrobePriority As FeatureVers
        Get
            If (_HasStrobeProps = True And _StrobePriority IsNot Nothing) Then
                Return _StrobePriority
            Else
                Return New FeatureVers()
            End If
        End Get
        Set(ByVal value As FeatureVers)
            _StrobePriority = value
        End Set
    End Property
    ''' <summary>
    ''' True for Hybrid and RCA, the same two types that NtpCorrectType maps to TimeBased.
    ''' </summary>
    Public ReadOnly Property UseHybridPropsRec As Boolean
        Get
            Dim MyReturn As Boolean = False
            If (_PropType = DeviceEnums.PropTypes.Hybrid Or _PropType = DeviceEnums.PropTypes.RCA) Then
                MyReturn = True
            End If
            Return MyReturn
        End Get
    End Property
    ''' <summary>
    ''' CallStatus_Main and CallStatus_Display must both pass for the same FeatureSet and version.
    ''' Any exception is traced and reported as False.
    ''' </summary>
    Public Function AllowCallStatusDisplay(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.CallStatus_Main.HasFeature(FeatSet, VersObj)) Then
                If (Me.CallStatus_Display.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same shape as AllowCallStatusDisplay, with the end-point feature as the second gate.
    ''' </summary>
    Public Function AllowCallStatusEndPoint(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.CallStatus_Main.HasFeature(FeatSet, VersObj)) Then
                If (Me.CallStatus_EndPoint.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Either the CA certificate feature or the device certificate feature is enough. DevCert_CSR
    ''' is not part of this check.
    ''' </summary>
    Public Function Allow_Certificates(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.CACert_Main.HasFeature(FeatSet, VersObj)) Then
                Return True
            ElseIf (Me.DevCert_Main.HasFeature(FeatSet, VersObj)) Then
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The stored flag answers without using FeatSet or VersObj. Only when the flag is False does
    ''' AllowVPH run, and that also requires Use848Values.
    ''' </summary>
    Public Function AllowChannelCID(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.HasChannelCID = True) Then ''simplest case - just check first boolean item
                Return True
            ElseIf (AllowVPH(FeatSet, VersObj)) Then  '''' only other way of gettign cid info is on a vph device
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Four gates must all pass: IC main, the colour-priority feature, sign main and sign clock
    ''' colour. Allow_IC_SignFontColor below uses the same chain with the font-colour feature
    ''' second.
    ''' </summary>
    Public Function Allow_IC_ColorPriority(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.IC_Main.HasFeature(FeatSet, VersObj)) Then
                If (Me.IC_ColorPriority.HasFeature(FeatSet, VersObj)) Then
                    If (Me.Sign_Main.HasFeature(FeatSet, VersObj)) Then
                        If (Me.Sign_ClockColor.HasFeature(FeatSet, VersObj)) Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same four-step chain as Allow_IC_ColorPriority, including the Sign_ClockColor step, with
    ''' IC_SignFontColor as the second gate.
    ''' </summary>
    Public Function Allow_IC_SignFontColor(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.IC_Main.HasFeature(FeatSet, VersObj)) Then
                If (Me.IC_SignFontColor.HasFeature(FeatSet, VersObj)) Then
                    If (Me.Sign_Main.HasFeature(FeatSet, VersObj)) Then
                        If (Me.Sign_ClockColor.HasFeature(FeatSet, VersObj)) Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' With the DHCP argument False, no feature is checked and the result is False. For example,
    ''' DHCP True, IgnoresDHCP False and NtpMultiServers present give True, while IgnoresDHCP True
    ''' gives False whatever the feature says.
    ''' </summary>
    Public Function Allow_Ntp_Order(ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
                                    ByVal DHCP As Boolean) As Boolean
        Try
            If (DHCP = True) Then
                If (IgnoresDHCP = False) Then
                    If (Me.NtpMultiServers.HasFeature(FeatSet, VersObj)) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Needs OneWayMode None and OneWayGlobal False before the line-out feature is checked. Any
    ''' one-way setting turns the toggle off.
    ''' </summary>
    Public Function AllowLineOutToggle(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim MyReturn As Boolean = False
        Try
            If (Me.OneWayMode = DeviceEnums.OneWayModes.None) Then
                If (Me.OneWayGlobal = False) Then
                    If (Me.LineOutToggle.HasFeature(FeatSet, VersObj)) Then
                        MyReturn = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' Without RouterVals the feature is not checked and the method returns False. With RouterVals,
    ''' the result is the feature check itself.
    ''' </summary>
    Public Function AllowMCLoopBlocking(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.RouterVals = True) Then
                Return Me.MCLoopBlocking.HasFeature(FeatSet, VersObj)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns exactly what AllowVPH returns for the same arguments.
    ''' </summary>
    Public Function AllowParentTypeByFeature(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (Me.AllowVPH(FeatSet, VersObj) = True) Then
                MyReturn = True
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Takes only a version: OneWayFlag is checked through its version-only HasFeature overload,
    ''' and OneWayMode must be Dual.
    ''' </summary>
    Public Function AllowOneWayToggle(ByVal VersObj As Version) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (Me.OneWayMode = DeviceEnums.OneWayModes.Dual) Then
                If ((Me.OneWayFlag.HasFeature(VersObj))) Then
                    MyReturn = True
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The chain runs in order: SIPLevel not None, the SIPSettings version gate with no FeatureSet,
    ''' then the analog-failover feature against both arguments.
    ''' </summary>
    Public Function AllowSIPAnalogFailover(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.SIPLevel <> DeviceEnums.SIPLevels.None) Then
                If (Me.SIPSettings.HasFeature(VersObj)) Then
                    If (Me.SIPAnalogFailover.HasFeature(FeatSet, VersObj)) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Every OneWayMode except FixedOW lets the stealth feature decide. Dual and None both pass
    ''' this gate.
    ''' </summary>
    Public Function AllowStealthMode(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.OneWayMode <> DeviceEnums.OneWayModes.FixedOW) Then
                If (Me.StealthMode.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Requires Use848Values before VPH_Main is consulted. A model with the VPH feature but without
    ''' 848 values therefore gets False.
    ''' </summary>
    Public Function AllowVPH(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (Me.Use848Values = True) Then
                If (Me.VPH_Main.HasFeature(FeatSet, VersObj)) Then
                    MyReturn = True
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Requires both the web main feature and the hashed-password feature; Web_Https is not
    ''' consulted.
    ''' </summary>
    Public Function AllowWebInterface(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.Web_Main.HasFeature(FeatSet, VersObj)) Then
                If (Me.Web_HashedPass.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Works in two phases. The first decides whether the channel is eligible at all. The second,
    ''' run only when the first passes and a FeatureSet is given, can cancel that eligibility. Any
    ''' exception gives False.
    ''' </summary>
    Public Function ChannelHasAutoDest(ByVal Channel As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (_HasChannelAutoDest = True) Then
                ''''IMX-3x <= 6.3.0 does not specify autodest from features file
                If (_ChannelsWithAutoDest Is Nothing) Then
                    ' A Nothing or empty list means every channel qualifies. For example, list {1,
                    ' 3} passes channels 1 and 3 and fails channel 2.
                    MyReturn = True
                ElseIf (_ChannelsWithAutoDest.Count = 0) Then
                    MyReturn = True
                ElseIf (_ChannelsWithAutoDest.Contains(Channel)) Then
                    MyReturn = True
                End If
            End If
            ' With FeatSet Nothing this phase is skipped, so only the flag and the list decide the
            ' result.
            If (MyReturn = True) Then
                If (FeatSet IsNot Nothing) Then
                    ' Combo or alternate input configuration cancels the auto-destination for
                    ' every channel. Only when neither is present are the page-only channels
                    ' examined.
                    If (Me.ComboInputConfig.HasFeature(FeatSet, VersObj) = True) Then
                        MyReturn = False
                    ElseIf (Me.AltInputConfig.HasFeature(FeatSet, VersObj) = True) Then
                        MyReturn = False
                    ElseIf (Me.PageOnlyChans.HasFeature(FeatSet, VersObj) = True) Then
                        ' Reads the page-only channel numbers from the FeatureSet entry. For
                        ' example, if the set holds {2} then channel 2 is refused and channel 3
                        ' keeps its auto-destination.
                        Dim OnlyChan As HashSet(Of Integer) = FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.GB_PageOnlyChans)
                        If (OnlyChan.Contains(Channel) = True) Then
                            MyReturn = False
                        End If
                    End If
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Assigns defaults directly to the backing fields of the auto-implemented properties, then
    ''' creates the FeatureVers instances. DeviceVisible and DefaultPrivacyTone are the only
    ''' Booleans set to True here.
    ''' </summary>
    Public Sub New()
        _DevType = 0
        _DeviceVisible = True
        _AllowFullSyslog = False
        _AllowProgramFirmware = False
        _AllowShutdown = False
        _AllowWebConfig = False
        _AltBinDir = ""
        _AutoDestItem = False
        _AutoDestLookup = False
        _BaseAddrStyle = DeviceEnums.AddrStyles.Unlimited
        _BoxNameAsHost = False
        _BoxNameLen = 19
        _CanBeSupervised = False
        _CardInfo = Nothing
        _ChannelAuxLimits = False
        _ChannelDescLen = 19
        _ClockInfo = False
        _DefaultCallTimer = 0
        _DefaultDirectCtrlSense = 625
        _DefaultIdleTimeout = 0
        _DefaultNtpOrder = DeviceEnums.NtpOrders.DHCPOnly
        _DefaultPrivacyTone = True
        _DialCodesRequired = False
        _ExcludeFromCache = False
        _ExcludeFromCodeList = False
        _ExcludeFromGlobalVolumes = False
        _FixedNetwork = False
        _FirmExtDelays = False
        _FlashStyle = DeviceEnums.FlashStyles.None
        _ForceCommCheck = False
        _ForceDoorUnlock = False
        _ForceGroupAutoDTMF = False
        _GlobalMemState = DeviceEnums.GlobalMemStates.AlwaysShow
        _HasChannelAutoDest = False
        _HasChannelCID = False
        _HasChannelCodec = False
        _HasChannelDNDOverride = False
        _HasChannelFwdBusy = False
        _HasChannelPrivacyTone = False
        _HasChannelVOX = False
        _HasCIDRinging = False
        _HasControlGroups = False
        _HasCpuInfo = False
        _HasEngrInfo = False
        _HasFailover = False
        _HasGroupCache = False
        _HasNortel = False
        _HasSacFile = False
        _HasSerialCards = False
        _HasSerialProps = False
        _HasStrobeProps = False
        _HasSyslog = False
        _HasSyslogHistory = False
        _HasULawFiles = False
        _HasVideo = False
        _HasVMInfo = False
        _HideSample = False
        _IgnoresCodes = False
        _IgnoresDHCP = False
        _IgnoresDNS = False
        _IgnoresFeatFile = False
        _IgnoresHostName = False
        _IgnoresPropVals = False
        _InputFuncDefault = 0
        _InputState = DeviceEnums.InputStates.InputsUsed
        _KnownSet = Nothing
        _LimitCtrlGroups = False
        ' A Basic default means HasLogLevel reports True for a new instance.
        _LogLevelStyle = DeviceEnums.LogLevelStyles.Basic
        _LSSCtrlFunction = False
        _LSSCtrlTimeout = False
        _LSSDevice = False
        _LSSDisableOnAC = False
        _LSSEvacAll = False
        _LSSFirePanel = False
        _LSSKeyDisable = False
        _LSSMainAccessory = Global.VoipDeviceInfo.LSSDevice.LSSAccessoryTypes.NONE
        _LSSMainAudioMonitor = False
        _LSSPulseRelay = False
        _LSSStopOnPage = False
        _LSSTamperSwitch = False
        _LSSTrackSilence = False
        _MaxStorePlay = 0
        _NeedsFirmware = False
        _OneWayGlobal = False
        _OneWayMode = DeviceEnums.OneWayModes.None
        _PasswdAsksCurrent = False
        _PropType = DeviceEnums.PropTypes.None
        _RelayCtlReset = False
        _RelayFuncDefault = 0
        _ResetACKRequired = False
        _RouterVals = False
        _SetupPortType = DeviceEnums.SetupPortTypes.Primary
        _ShellEnabled = False
        _ShowOnly = False
        _SingleClearDNS = False
        _SIPBasicChannels = 0
        _SIPEnhancedChannels = 0
        _SIPLevel = DeviceEnums.SIPLevels.None
        _SIPOutputOnly = False
        _SplitDoorUnlock = False
        _StartupRevType = DeviceEnums.StartupRevTypes.RevIsUsed
        _StaticCacheType = DeviceEnums.CacheTypes.None
        ' An Offsets default means HasTimeSettings reports True for a new instance without any
        ' feature check.
        _TimeLevel = DeviceEnums.TimeLevels.Offsets
        _TimeZoneAdjust = False
        _UpdateNeedsCards = False
        _Use848Values = False
        _UseHuntGroups = False
        _UseSchedInfo = False
        _UseValNetInfo = False
        _UseVolumeOffsets = False
        _WindowsPlatform = False
        Me._HasGroupCtrl = False
        Me._HasNortelProps = False
        Me._SIPAddressItem = False
        ' A throw from any constructor below is traced and swallowed. Fields after the failing one
        ' keep Nothing.
        Try
            _KnownSet = New FeatureSet()
            _ChannelsWithAutoDest = New List(Of Integer)()
            ' Only these four instances get SetAllVersion. Every other FeatureVers relies on its
            ' constructor alone, some tagged with a FeatureTypes value and some untagged.
            _AllowChannelSizeExt = New FeatureVers()
            _AllowChannelSizeExt.SetAllVersion()
            _AllowChannelSizeMax = New FeatureVers()
            _AllowChannelSizeMax.SetAllVersion()
            _SeparateHost = New FeatureVers()
            _SeparateHost.SetAllVersion()
            _StoresLastUpdate = New FeatureVers()
            _StoresLastUpdate.SetAllVersion()
            _AltInputConfig = New FeatureVers(DeviceEnums.FeatureTypes.GB_AltInputConfig)
            _AudioStatus = New FeatureVers(DeviceEnums.FeatureTypes.GB_AudioStatus)
            _AutoDTMFDes = New FeatureVers(DeviceEnums.FeatureTypes.GB_AutoDTMFDes)
            _BoxList = New FeatureVers()
            _BoxListIP = New FeatureVers()
            _CACert_Main = New FeatureVers(DeviceEnums.FeatureTypes.CACert_Main)
            _CallStatus_Main = New FeatureVers(DeviceEnums.FeatureTypes.CallStatus_Main)
            _CallStatus_Display = New FeatureVers(DeviceEnums.FeatureTypes.CallStatus_Display)
            _CallStatus_EndPoint = New FeatureVers(DeviceEnums.FeatureTypes.CallStatus_EndPoint)
            _CanDetachInputs = New FeatureVers()
            _ChannelAutoAnswer = New FeatureVers()
            _ChannelAutoDTMF = New FeatureVers()
            _ChannelLongDTMF = New FeatureVers()
            _ChannelAuxInput = New FeatureVers()
            _ChannelDisableSpeaker = New FeatureVers()
            _ChannelDTMFTone = New FeatureVers(DeviceEnums.FeatureTypes.GB_DTMFTone)
            _ChannelFwdNoAnswer = New FeatureVers(DeviceEnums.FeatureTypes.GB_FwdNoAnswer)
            _ChannelIncompleteMsg = New FeatureVers()
            _ChannelNoFwdTimeout = New FeatureVers(DeviceEnums.FeatureTypes.GB_NoFwdTimeout)
            _ChannelRecVol = New FeatureVers(DeviceEnums.FeatureTypes.GB_RecVol)
            _ChannelXmtVol = New FeatureVers(DeviceEnums.FeatureTypes.GB_XmtVol)
            _ChannelPaging = New FeatureVers()
            _ChannelPreAnnounce = New FeatureVers()
            _ChannelRingbackTone = New FeatureVers()
            _ChannelSecAutoDest = New FeatureVers(DeviceEnums.FeatureTypes.GB_ChnlSecAutoDest)
            _ChannelSupervise = New FeatureVers(DeviceEnums.FeatureTypes.GB_ChannelSupervise)
            _ChannelTimers = New FeatureVers()
            _Cistera = New FeatureVers()
            _Codecs_G722 = New FeatureVers(DeviceEnums.FeatureTypes.Codecs_G722)
            _Codecs_G711_G722 = New FeatureVers(DeviceEnums.FeatureTypes.Codecs_G711_G722)
            _CodeList = New FeatureVers(DeviceEnums.FeatureTypes.GB_CodeList)
            _CodeTranslation = New FeatureVers(DeviceEnums.FeatureTypes.GB_CodeTranslation)
            _ComboInputConfig = New FeatureVers(DeviceEnums.FeatureTypes.GB_ComboInputConfig)
            _DefaultDHCP = New FeatureVers(DeviceEnums.FeatureTypes.GB_DefaultDHCP)
            _DevCert_CSR = New FeatureVers(DeviceEnums.FeatureTypes.DevCert_CSR)
            _DevCert_Main = New FeatureVers(DeviceEnums.FeatureTypes.DevCert_Main)
            _DevSuper_Main = New FeatureVers(DeviceEnums.FeatureTypes.DevSuper_Main)
            _DevSuper_CodeMode = New FeatureVers(DeviceEnums.FeatureTypes.DevSuper_CodeMode)
            _DevSuper_IPMode = New FeatureVers(DeviceEnums.FeatureTypes.DevSuper_IPMode)
            _DialToneType = New FeatureVers(DeviceEnums.FeatureTypes.GB_DialToneType)
            _DisableCallQueue = New FeatureVers(DeviceEnums.FeatureTypes.GB_DisableCallQueue)
            _DoorTime = New FeatureVers()
            _DoorTimeExt = New FeatureVers()
            _DualVolumeControl = New FeatureVers(DeviceEnums.FeatureTypes.GB_DualVolumeControl)
            _EncryptComms = New FeatureVers(DeviceEnums.FeatureTypes.EncryptComms_Main)
            _Ext848Values = New FeatureVers()
            _ExtSuperList = New FeatureVers(DeviceEnums.FeatureTypes.GB_ExtSuperList)
            _FlashGroups = New FeatureVers()
            _FlashOnCalls = New FeatureVers(DeviceEnums.FeatureTypes.GB_FlashOnCalls)
            _Fmt24Hour = New FeatureVers()
            _FullAddrStyle = New FeatureVers()
            _FullDuplex = New FeatureVers(DeviceEnums.FeatureTypes.GB_FullDuplex)
            _FXOOutOrig = New FeatureVers(DeviceEnums.FeatureTypes.GB_FXOOutOrig)
            _FXOOutVolume = New FeatureVers(DeviceEnums.FeatureTypes.GB_FXOOutVolume)
            _GlobalPageVol = New FeatureVers(DeviceEnums.FeatureTypes.GB_GlobalPageVol)
            _GMCastActive = New FeatureVers()
            _GroundSuper_Main = New FeatureVers(DeviceEnums.FeatureTypes.GroundSuper_Main)
            ' Created here even though the GroupMembers getter hides it until HasGroupCache is
            ' set.
            _GroupMembers = New FeatureVers()
            _GroupMemList = New FeatureVers()
            _GroupMulticast = New FeatureVers()
            _HalfDuplex = New FeatureVers(DeviceEnums.FeatureTypes.GB_HalfDuplex)
            _IC_ColorPriority = New FeatureVers(DeviceEnums.FeatureTypes.IC_ColorPriority)
            _IC_DNSSrv = New FeatureVers(DeviceEnums.FeatureTypes.IC_DNSSrv)
            _IC_Main = New FeatureVers(DeviceEnums.FeatureTypes.IC_Main)
            _IC_Manual = New FeatureVers(DeviceEnums.FeatureTypes.IC_Manual)
            _IC_NtpOnly = New FeatureVers(DeviceEnums.FeatureTypes.IC_NtpOnly)
            _IC_RtpTimeout = New FeatureVers(DeviceEnums.FeatureTypes.IC_RtpTimeout)
            _IC_SignFontColor = New FeatureVers(DeviceEnums.FeatureTypes.IC_SignFontColor)
            _IC_SIPSupport = New FeatureVers(DeviceEnums.FeatureTypes.IC_SIPSupport)
            _IC_SnmpTraps = New FeatureVers(DeviceEnums.FeatureTypes.IC_SnmpTraps)
            _IC_TimeCtrl = New FeatureVers(DeviceEnums.FeatureTypes.IC_TimeCtrl)
            _IGMPKeepAlive = New FeatureVers(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            _InputCallAnswer = New FeatureVers(DeviceEnums.FeatureTypes.GB_CallAnswerInput)
            _InputDND = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_DND)
            _InputGroupSelect = New FeatureVers()
            _InputLockdown = New FeatureVers(DeviceEnums.FeatureTypes.GB_LockdownInput)
            _InputPushToPage = New FeatureVers()
            _InputSiteManager = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_SiteManager)
            _InputSuper_GB = New FeatureVers(DeviceEnums.FeatureTypes.GB_InputSupervise)
            _InputSuper_Main = New FeatureVers(DeviceEnums.FeatureTypes.InputSuper_Main)
            _Inputs_BootDelay = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_BootDelay)
            _Inputs_IgnoreBoot = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_IgnoreBoot)
            _Inputs_SIPFwdRequest = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_SIPFwdRequest)
            _Inputs_ValidityDelay = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_ValidityDelay)
            _Inputs_VolumeUpDown = New FeatureVers(DeviceEnums.FeatureTypes.Inputs_VolumeUpDown)
            _IODialCode = New FeatureVers()
            _LedCtrl = New FeatureVers()
            _LineOutToggle = New FeatureVers(DeviceEnums.FeatureTypes.GB_LineOutToggle)
            _LineSuper_Main = New FeatureVers(DeviceEnums.FeatureTypes.LineSuper_Main)
            _LineSuper_Self = New FeatureVers(DeviceEnums.FeatureTypes.LineSuper_Self)
            _LiveTimeAdjust = New FeatureVers(DeviceEnums.FeatureTypes.GB_LiveTimeAdjust)
            _LLMNR = New FeatureVers(DeviceEnums.FeatureTypes.GB_LLMNR)
            _LockdownList = New FeatureVers(DeviceEnums.FeatureTypes.GB_LockdownList)
            _MCLoopBlocking = New FeatureVers(DeviceEnums.FeatureTypes.UTM_LoopBlocking)
            _MQTT_Main = New FeatureVers(DeviceEnums.FeatureTypes.MQTT_Main)
            _NtpMultiServers = New FeatureVers(DeviceEnums.FeatureTypes.GB_NtpMultiServers)
            _NtpOverride = New FeatureVers(DeviceEnums.FeatureTypes.GB_NtpOverride)
            _OneWayFlag = New FeatureVers()
            _OutputFilter = New FeatureVers(DeviceEnums.FeatureTypes.GB_OutputFilter)
            _OverrideOrigPage = New FeatureVers(DeviceEnums.FeatureTypes.GB_OverrideOrigPage)
            _PageOnlyChans = New FeatureVers(DeviceEnums.FeatureTypes.GB_PageOnlyChans)
            _PasswdMsg = New FeatureVers()
            _Polycom = New FeatureVers(DeviceEnums.FeatureTypes.Polycom_Main)
            _RealTimeVolume = New FeatureVers()
            _RelayCtl = New FeatureVers()
            _RelayDtmfConfig = New FeatureVers(DeviceEnums.FeatureTypes.GB_RelayDTMFConfig)
            _RelayFailThreshold = New FeatureVers()
            _RelayFollowDTMF = New FeatureVers(DeviceEnums.FeatureTypes.GB_FollowDTMF)
            _RelayPriority = New FeatureVers(DeviceEnums.FeatureTypes.GB_RelayPriority)
            _RelaySchedule = New FeatureVers(DeviceEnums.FeatureTypes.RelaySched_Main)
            _ResetMsgAllowed = New FeatureVers()
            _RingTones = New FeatureVers(DeviceEnums.FeatureTypes.GB_RingTones)
            _ScopeDefs = New FeatureVers()
            _SecondarySpeaker = New FeatureVers(DeviceEnums.FeatureTypes.GB_SecondarySpeaker)
            _SecureAcceptInsecure = New FeatureVers(DeviceEnums.FeatureTypes.Secure_AcceptInsecure)
            _SecureDest = New FeatureVers(DeviceEnums.FeatureTypes.Secure_Dest)
            _SecureSource = New FeatureVers(DeviceEnums.FeatureTypes.Secure_Source)
            _SecureDest_Legacy = New FeatureVers()
            _SecureSource_Legacy = New FeatureVers()
            _ServerInputs = New FeatureVers(DeviceEnums.FeatureTypes.GB_ServerInputs)
            _SetSysTimeVal = New FeatureVers()
            _Sign_Main = New FeatureVers(DeviceEnums.FeatureTypes.Sign_Main)
            _Sign_ClockColor = New FeatureVers(DeviceEnums.FeatureTypes.Sign_ClockColor)
            _Sign_ClockFormat = New FeatureVers(DeviceEnums.FeatureTypes.Sign_ClockFormat)
            _Sign_EcoMode = New FeatureVers(DeviceEnums.FeatureTypes.Sign_EcoMode)
            _Sign_FixedBrightness = New FeatureVers(DeviceEnums.FeatureTypes.Sign_FixedBrightness)
            _Sign_Language = New FeatureVers(DeviceEnums.FeatureTypes.Sign_Language)
            _Sign_LightSensor = New FeatureVers(DeviceEnums.FeatureTypes.Sign_LightSensor)
            _Sign_MaxBrightness = New FeatureVers(DeviceEnums.FeatureTypes.Sign_MaxBrightness)
            _Sign_TimedBrightness = New FeatureVers(DeviceEnums.FeatureTypes.Sign_TimedBrightness)
            _SignCD_Main = New FeatureVers(DeviceEnums.FeatureTypes.SignCD_Main)
            _SignCD_Relay = New FeatureVers(DeviceEnums.FeatureTypes.SignCD_Relay)
            _SIPActive = New FeatureVers()
            _SIPAddressList = New FeatureVers()
            _SIPAnalogFailover = New FeatureVers(DeviceEnums.FeatureTypes.SIP_AnalogFailover)
            _SIPAskGroup = New FeatureVers()
            _SIPAutoDest = New FeatureVers()
            _SIPAutoDTMF = New FeatureVers(DeviceEnums.FeatureTypes.SIP_AutoDTMF)
            _SIPBackups = New FeatureVers()
            _SIPBusyVals = New FeatureVers()
            _SIPCallerID = New FeatureVers()
            _SIPCallPriority = New FeatureVers(DeviceEnums.FeatureTypes.SIP_CallPriority)
            _SIPChannelMapping = New FeatureVers(DeviceEnums.FeatureTypes.SIP_ChannelMapping)
            _SIPControl = New FeatureVers()
            _SIPCtrlTimers = New FeatureVers()
            _SIPEngConvert = New FeatureVers()
            _SIPEnhanced = New FeatureVers(DeviceEnums.FeatureTypes.SIP_Enhanced)
            _SIPExternIP = New FeatureVers()
            _SIPIntercomFwd = New FeatureVers(DeviceEnums.FeatureTypes.SIP_IntercomFwd)
            _SIPModeTrunk = New FeatureVers(DeviceEnums.FeatureTypes.SIP_TrunkMode)
            _SIPMultiCall = New FeatureVers(DeviceEnums.FeatureTypes.SIP_MultiCall)
            _SIPNightRingEnhanced = New FeatureVers(DeviceEnums.FeatureTypes.SIP_NightRingEnhanced)
            _SIPNightRingStandard = New FeatureVers(DeviceEnums.FeatureTypes.SIP_NightRingStandard)
            _SIPNightRingOffset = New FeatureVers(DeviceEnums.FeatureTypes.SIP_NightRingOffset)
            _SIPNightRingTone = New FeatureVers(DeviceEnums.FeatureTypes.SIP_NightRingTone)
            _SIPOptTimers = New FeatureVers()
            _SIPPreAnnBasic = New FeatureVers()
            _SIPRegStatus = New FeatureVers(DeviceEnums.FeatureTypes.SIP_RegStatus)
            _SIPRegVals = New FeatureVers()
            _SIPRelayTone = New FeatureVers()
            _SIPRingTimeout = New FeatureVers(DeviceEnums.FeatureTypes.SIP_RingTimeout)
            _SIPSecAutoDest = New FeatureVers()
            _SIPSettings = New FeatureVers()
            _SIP_SRTP = New FeatureVers(DeviceEnums.FeatureTypes.SIP_SRTP)
            _SIP_TcpTransport = New FeatureVers(DeviceEnums.FeatureTypes.SIP_TcpTransport)
            _SIP_TLSTransport = New FeatureVers(DeviceEnums.FeatureTypes.SIP_TLSTransport)
            _SIPTransVisible = New FeatureVers(DeviceEnums.FeatureTypes.SIP_TransVisible)
            _SIPTrunkDialCode = New FeatureVers(DeviceEnums.FeatureTypes.SIP_TrunkDialCode)
            _SIPTrunkMultiDest = New FeatureVers(DeviceEnums.FeatureTypes.SIP_TrunkMultiDest)
            _SIPVolumes = New FeatureVers(DeviceEnums.FeatureTypes.SIP_Volumes)
            _SIPVOXSilence = New FeatureVers()
            _SNMP_Main = New FeatureVers(DeviceEnums.FeatureTypes.SNMP_Main)
            _SpeakerType = New FeatureVers(DeviceEnums.FeatureTypes.GB_SpeakerType)
            _StealthMode = New FeatureVers(DeviceEnums.FeatureTypes.GB_StealthMode)
            _StrobeAdvanced = New FeatureVers()
            _StrobePriority = New FeatureVers(DeviceEnums.FeatureTypes.GB_StrobePriority)
            _StunServer = New FeatureVers()
            _SuperRelayDelay = New FeatureVers(DeviceEnums.FeatureTypes.GB_SuperRelayDelay)
            _SynApps_Main = New FeatureVers(DeviceEnums.FeatureTypes.SynApps_Main)
            _SynApps_Input = New FeatureVers(DeviceEnums.FeatureTypes.SynApps_Input)
            _SyslogTcp = New FeatureVers(DeviceEnums.FeatureTypes.GB_SyslogTcp)
            _TalkbackVals = New FeatureVers()
            _ThreatLevels = New FeatureVers(DeviceEnums.FeatureTypes.TLI_Main)
            _TimePosixByRev = New FeatureVers()
            _TimeServerOnly = New FeatureVers()
            _UseAltSSHPort = New FeatureVers()
            _UseDebugPorts = New FeatureVers()
            _UseInputConfig = New FeatureVers()
            _ValGateway_Main = New FeatureVers(DeviceEnums.FeatureTypes.ValGateway_Main)
            _ValGateway_AutoDTMF = New FeatureVers(DeviceEnums.FeatureTypes.ValGateway_AutoDTMF)
            _VersionInfo = New FeatureVers()
            _VLAN_Main = New FeatureVers(DeviceEnums.FeatureTypes.VLAN_Main)
            _VLAN_Static = New FeatureVers(DeviceEnums.FeatureTypes.VLAN_Static)
            _VLAN_DHCP = New FeatureVers(DeviceEnums.FeatureTypes.VLAN_DHCP)
            _VLAN_LLDP = New FeatureVers(DeviceEnums.FeatureTypes.VLAN_LLDP)
            _VoxRelay = New FeatureVers(DeviceEnums.FeatureTypes.GB_VoxRelay)
            _VPH_Main = New FeatureVers(DeviceEnums.FeatureTypes.VPH_Main)
            _Web_Main = New FeatureVers(DeviceEnums.FeatureTypes.Web_Main)
            _Web_HashedPass = New FeatureVers(DeviceEnums.FeatureTypes.Web_HashedPass)
            _Web_Https = New FeatureVers(DeviceEnums.FeatureTypes.Web_Https)
            _WebStatus = New FeatureVers()
            _WiFi_Main = New FeatureVers(DeviceEnums.FeatureTypes.WiFi_Main)
            _WiFi_AP = New FeatureVers(DeviceEnums.FeatureTypes.WiFi_AP)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Starts from BaseAddrStyle and promotes it to Unlimited only when the style is limited and
    ''' FullAddrStyle passes for the version. If that check throws, the base style is returned.
    ''' </summary>
    Public Function GetAddrStyle(ByVal VersObj As Version) As DeviceEnums.AddrStyles
        Dim MyReturn As DeviceEnums.AddrStyles = Me.BaseAddrStyle
        Try
            If (MyReturn <> DeviceEnums.AddrStyles.Unlimited) Then
                If (Me.FullAddrStyle IsNot Nothing) Then
                    If (Me.FullAddrStyle.HasFeature(VersObj)) Then
                        MyReturn = DeviceEnums.AddrStyles.Unlimited
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' Has three tiers: without the extended feature the size is 4, with extended but not max it is
    ''' 8, and with both it is 192. LargePossible reports whether the gate that failed could ever
    ''' pass. There is no Try here, so an exception reaches the caller.
    ''' </summary>
    Public Function GetChannelSizeInfo(VersObj As Version) As ChannelSizeInfo
        Dim MyReturn As New ChannelSizeInfo()
        If (Me.AllowChannelSizeExt.HasFeature(VersObj) = False) Then
            MyReturn.AllowLarge = False
            MyReturn.ChannelSize = 4
            MyReturn.LargePossible = Me.AllowChannelSizeExt.FeaturePossible()
        ElseIf (Me.AllowChannelSizeMax.HasFeature(VersObj) = False) Then
            MyReturn.AllowLarge = False
            MyReturn.ChannelSize = 8
            MyReturn.LargePossible = Me.AllowChannelSizeMax.FeaturePossible()
        Else
            MyReturn.AllowLarge = True
            MyReturn.ChannelSize = 192
            MyReturn.LargePossible = True
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Combo or alternate configuration gives MultiConfig, but only with a non-null FeatureSet.
    ''' Otherwise UseInputConfig passing for the version gives SingleConfig, and FixedInputs is the
    ''' fallback. For example, with FeatSet Nothing, only UseInputConfig can change the result.
    ''' </summary>
    Public Function GetInputConfigStyle(ByVal FeatSet As FeatureSet, VersObj As Version) As DeviceEnums.InputConfigStyles
        Dim MyFlag As Boolean
        Dim MyReturn As DeviceEnums.InputConfigStyles = DeviceEnums.InputConfigStyles.FixedInputs
        If (FeatSet IsNot Nothing) Then
            If (MyFlag = False) Then
                If (Me.ComboInputConfig.HasFeature(FeatSet, VersObj) = True) Then
                    MyFlag = True
                    MyReturn = DeviceEnums.InputConfigStyles.MultiConfig
                End If
            End If
            If (MyFlag = False) Then
                If (Me.AltInputConfig.HasFeature(FeatSet, VersObj) = True) Then
                    MyFlag = True
                    MyReturn = DeviceEnums.InputConfigStyles.MultiConfig
                End If
            End If
        End If
        ' MyFlag records that a MultiConfig match was found, so that SingleConfig cannot overwrite
        ' it.
        If (MyFlag = False) Then
            If (Me.UseInputConfig.HasFeature(VersObj) = True) Then
                MyReturn = DeviceEnums.InputConfigStyles.SingleConfig
            End If
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' G711 is added first and unconditionally, then G722 and the combined entry as their features
    ''' pass, always in that order. If a feature check throws, the list built so far is returned.
    ''' </summary>
    Public Function GetSupportedCodecs(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As List(Of DeviceEnums.Codecs)
        Dim MyReturn As New List(Of DeviceEnums.Codecs)
        Try
            MyReturn.Add(DeviceEnums.Codecs.G711)
            If (Me.Codecs_G722.HasFeature(FeatSet, VersObj)) Then
                MyReturn.Add(DeviceEnums.Codecs.G722)
            End If
            If (Me.Codecs_G711_G722.HasFeature(FeatSet, VersObj)) Then
                MyReturn.Add(DeviceEnums.Codecs.G711_G722)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' Returns 0 unless the threat-level feature passes for the set and the set also holds a
    ''' TLI_Count entry. In that case the entry's FeatData becomes the count.
    ''' </summary>
    Public Function GetThreatLevelCount(ByVal FeatSet As FeatureSet) As Integer
        Dim MyReturn As Integer = 0
        Try
            If (FeatSet IsNot Nothing) Then
                If (Me.ThreatLevels.HasFeature(FeatSet) = True) Then
                    If (FeatSet.Contains(DeviceEnums.FeatureTypes.TLI_Count) = True) Then
                        MyReturn = FeatSet(DeviceEnums.FeatureTypes.TLI_Count).FeatData
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' Starts at 12 and takes the FeatureSet's Sign_MaxBrightness data only when it is at least 1.
    ''' For example, data 8 gives 8, and data 0 or a negative value keeps 12.
    ''' </summary>
    Public Function GetSignMaxBrightness(ByVal FeatSet As FeatureSet) As Integer
        Dim FeatVal As Integer
        Dim MyReturn As Integer = 12
        Try
            If (FeatSet IsNot Nothing) Then
                If (Me.Sign_MaxBrightness.HasFeature(FeatSet) = True) Then
                    If (FeatSet.Contains(DeviceEnums.FeatureTypes.Sign_MaxBrightness) = True) Then
                        FeatVal = FeatSet(DeviceEnums.FeatureTypes.Sign_MaxBrightness).FeatData
                        If (FeatVal >= 1) Then
                            MyReturn = FeatVal
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' Only a single-channel model qualifies. NumChannels of 2 gives False even when the version
    ''' passes the backing field's check.
    ''' </summary>
    Public Function HasCistera(ByVal VersObj As Version, ByVal NumChannels As Integer) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (NumChannels = 1) Then
                If (Me._Cistera.HasFeature(VersObj)) Then
                    MyReturn = True
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' After the group-cache and group-member version gates, ForceGroupAutoDTMF returns True
    ''' immediately. Otherwise only a UPI model can pass, and it needs both the gateway main and
    ''' gateway auto-DTMF features. Every other unforced type gives False.
    ''' </summary>
    Public Function HasGroupAutoDTMF(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.HasGroupCache = True) Then
                If (Me.GroupMembers.HasFeature(VersObj)) Then
                    If (Me.ForceGroupAutoDTMF = True) Then
                        Return True
                    ElseIf (Me.PropType = DeviceEnums.PropTypes.UPI) Then
                        If (Me.ValGateway_Main.HasFeature(FeatSet, VersObj)) Then
                            If (Me.ValGateway_AutoDTMF.HasFeature(FeatSet, VersObj)) Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    Public Function HasGroupAutoSIP(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        ''''not processing ForceGroupAutoDTMF flag - because it hasn't been needed yet
        Try
            If (Me.HasGroupCache = True) Then
                If (Me.GroupMembers.HasFeature(VersObj)) Then
                    If (Me.SIPAutoDTMF.HasFeature(FeatSet, VersObj)) Then
                        ' Unlike HasGroupAutoDTMF, non-UPI types pass once SIPAutoDTMF is present;
                        ' UPI additionally needs the gateway main feature.
                        If (Me.PropType = DeviceEnums.PropTypes.UPI) Then
                            If (Me.ValGateway_Main.HasFeature(FeatSet, VersObj)) Then
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' GetInputConfigStyle must give SingleConfig or MultiConfig, so FixedInputs models never
    ''' report supervision. After that, either the main input-supervision feature or the GB one is
    ''' enough.
    ''' </summary>
    Public Function HasInputChannelSupervision(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim InputStyle As DeviceEnums.InputConfigStyles
        Try
            InputStyle = Me.GetInputConfigStyle(FeatSet, VersObj)
            If (InputStyle = DeviceEnums.InputConfigStyles.SingleConfig) Or (InputStyle = DeviceEnums.InputConfigStyles.MultiConfig) Then
                If (Me.InputSuper_Main.HasFeature(FeatSet, VersObj)) Then
                    Return True
                ElseIf (Me.InputSuper_GB.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Sign main, sign clock colour and the sign CD feature must all pass.
    ''' </summary>
    Public Function HasSignTextColor(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.Sign_Main.HasFeature(FeatSet, VersObj)) Then
                If (Me.Sign_ClockColor.HasFeature(FeatSet, VersObj)) Then
                    If (Me.SignCD_Main.HasFeature(FeatSet, VersObj)) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' SIPLevel must be exactly Basic and SIPSettings must pass for the version. After that, the
    ''' standard night-ring feature is enough on its own. Otherwise both SIP enhanced and the
    ''' enhanced night ring are needed.
    ''' </summary>
    Public Function HasSIPNightRing(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.SIPLevel = DeviceEnums.SIPLevels.Basic) Then
                If (Me.SIPSettings.HasFeature(VersObj)) Then
                    If (Me.SIPNightRingStandard.HasFeature(FeatSet, VersObj)) Then
                        Return True
                    ElseIf (Me.SIPEnhanced.HasFeature(FeatSet, VersObj)) Then
                        If (Me.SIPNightRingEnhanced.HasFeature(FeatSet, VersObj)) Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Uses the same SIP gates as HasSIPNightRing, but then tests StrobeAdvanced for the version.
    ''' Because that getter is masked, HasStrobeProps False gives False.
    ''' </summary>
    Public Function HasSIPNightRingDefaultOn(ByVal VersObj As Version) As Boolean
        Try
            If (Me.SIPLevel = DeviceEnums.SIPLevels.Basic) Then
                If (Me.SIPSettings.HasFeature(VersObj)) Then
                    If (Me.StrobeAdvanced.HasFeature(VersObj)) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same gates as HasSIPNightRingDefaultOn, plus HasSIPNightRing must be False. So whenever this
    ''' returns True, DefaultOn also returns True for the same version.
    ''' </summary>
    Public Function HasSIPNightRingForced(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.SIPLevel = DeviceEnums.SIPLevels.Basic) Then
                If (Me.SIPSettings.HasFeature(VersObj)) Then
                    If (Me.StrobeAdvanced.HasFeature(VersObj)) Then
                        If (Me.HasSIPNightRing(FeatSet, VersObj) = False) Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Separate from HasSIPNightRing. It does not check SIPLevel or SIPSettings. It needs a UPI
    ''' model in Nortavio page mode, with SIP enhanced, enhanced night ring and the gateway feature
    ''' all present.
    ''' </summary>
    Public Function HasSIPNightRingGroup(ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
                                         ByVal PageMode As DeviceEnums.UPIPageModes) As Boolean
        ' And does not short-circuit in VB, so both the PropType and PageMode comparisons are
        ' evaluated; both are plain enum compares.
        Try
            If (Me.PropType = DeviceEnums.PropTypes.UPI And PageMode = DeviceEnums.UPIPageModes.Nortavio) Then
                If (Me.SIPEnhanced.HasFeature(FeatSet, VersObj)) Then
                    If (Me.SIPNightRingEnhanced.HasFeature(FeatSet, VersObj)) Then
                        If (Me.ValGateway_Main.HasFeature(FeatSet, VersObj)) Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Builds on HasSIPNightRing, so every SIPLevel and SIPSettings rule applies before the offset
    ''' feature is checked.
    ''' </summary>
    Public Function HasSIPNightRingOffset(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.HasSIPNightRing(FeatSet, VersObj)) Then
                If (Me.SIPNightRingOffset.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same pattern as HasSIPNightRingOffset, with the night-ring tone feature as the final gate.
    ''' </summary>
    Public Function HasSIPNightRingTone(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.HasSIPNightRing(FeatSet, VersObj)) Then
                If (Me.SIPNightRingTone.HasFeature(FeatSet, VersObj)) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The main line-supervision feature is tried first, then channel supervision; either one gives
    ''' True.
    ''' </summary>
    Public Function HasSpkrSupervision(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            If (Me.LineSuper_Main.HasFeature(FeatSet, VersObj)) Then
                Return True
            ElseIf (Me.ChannelSupervise.HasFeature(FeatSet, VersObj)) Then
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Only the current destination and source features count; SecureDest_Legacy and
    ''' SecureSource_Legacy are not consulted.
    ''' </summary>
    Public Function HasSecurity(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (Me._SecureDest.HasFeature(FeatSet, VersObj)) Then
                MyReturn = True
            ElseIf (Me._SecureSource.HasFeature(FeatSet, VersObj)) Then
                MyReturn = True
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' None gives False, ServerOnly defers to the TimeServerOnly version check, and every other
    ''' level gives True. For example, the default Offsets returns True without looking at VersObj.
    ''' </summary>
    Public Function HasTimeSettings(ByVal VersObj As Version) As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (_TimeLevel <> DeviceEnums.TimeLevels.None) Then
                If (_TimeLevel = DeviceEnums.TimeLevels.ServerOnly) Then
                    MyReturn = Me.TimeServerOnly.HasFeature(VersObj)
                Else
                    MyReturn = True
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Picks one of two lookup modes. If the FeatureSet supports GB_VolumeControls, each volume
    ''' type is answered by the set itself. Otherwise the answer comes from per-version FeatureVers
    ''' checks.
    ''' </summary>
    Public Function HasVolume(ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
                              ByVal VolType As DeviceEnums.VolumeTypes) As Boolean
        Try
            Dim IsChanVol As Boolean = False
            Dim MyType As DeviceEnums.FeatureTypes
            If (FeatSet IsNot Nothing) Then
                ' A Nothing FeatureSet leaves IsChanVol False, so the version-based branch below
                ' is used.
                If (FeatSet.Supports(DeviceEnums.FeatureTypes.GB_VolumeControls) = True) Then
                    IsChanVol = True
                End If
            End If
            If (IsChanVol = True) Then
                Select Case VolType
                    Case DeviceEnums.VolumeTypes.RecVol
                        MyType = DeviceEnums.FeatureTypes.GB_RecVol
                    Case DeviceEnums.VolumeTypes.XmtVol
                        MyType = DeviceEnums.FeatureTypes.GB_XmtVol
                    Case DeviceEnums.VolumeTypes.PageVol
                        MyType = DeviceEnums.FeatureTypes.GB_ChnlPageVol
                    Case DeviceEnums.VolumeTypes.ExtRecVol
                        MyType = DeviceEnums.FeatureTypes.GB_ExtRecVol
                    Case DeviceEnums.VolumeTypes.ExtXmtVol
                        MyType = DeviceEnums.FeatureTypes.GB_ExtXmtVol
                    Case Else
                        MyType = DeviceEnums.FeatureTypes.Unknown
                End Select
                ' Unknown volume types leave MyType as Unknown and fall through to the final
                ' False.
                If (MyType <> DeviceEnums.FeatureTypes.Unknown) Then
                    Return FeatSet.Supports(MyType)
                End If
            Else
                ' In this branch ExtRecVol and ExtXmtVol have no case of their own and return
                ' False.
                Select Case VolType
                    Case DeviceEnums.VolumeTypes.RecVol
                        Return Me.ChannelRecVol.HasFeature(VersObj)
                    Case DeviceEnums.VolumeTypes.XmtVol
                        Return Me.ChannelXmtVol.HasFeature(VersObj)
                    Case DeviceEnums.VolumeTypes.PageVol
                        ' Page volume needs the transmit version and dual volume control. For
                        ' example, transmit passing without dual control gives False.
                        If (Me.ChannelXmtVol.HasFeature(VersObj)) Then
                            If (Me.DualVolumeControl.HasFeature(FeatSet, VersObj)) Then
                                Return True
                            End If
                        End If
                    Case Else
                End Select
            End If
            Return False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Either the transport-visible feature or TLS transport is enough. TCP transport alone does
    ''' not count here, although it does count in SIPTransportSupported.
    ''' </summary>
    Public Function SIPTransportAllowed(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim MyReturn As Boolean = False
        If (Me.SIPTransVisible.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        ElseIf (Me.SIP_TLSTransport.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Accepts any of TCP, visible or TLS, so every case that SIPTransportAllowed accepts is also
    ''' accepted here.
    ''' </summary>
    Public Function SIPTransportSupported(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim MyReturn As Boolean = False
        If (Me.SIP_TcpTransport.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        ElseIf (Me.SIPTransVisible.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        ElseIf (Me.SIP_TLSTransport.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' The NtpOverride feature in the set is enough on its own. Otherwise TimePosixByRev only has
    ''' to be possible in some version; no version is checked.
    ''' </summary>
    Public Function TimePosixPossible(ByVal FeatSet As FeatureSet) As Boolean
        Dim MyReturn As Boolean = False
        Try
            If (Me.NtpOverride.HasFeature(FeatSet)) Then
                MyReturn = True
            ElseIf (Me.TimePosixByRev.FeaturePossible()) Then
                MyReturn = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' When no override is present, the revision text is parsed with Version.TryParse. For example,
    ''' "2.4.1" is then checked against TimePosixByRev, while blank, "abc" or a single number such
    ''' as "5" fail to parse and give False.
    ''' </summary>
    Public Function TimePosixSupported(ByVal FeatSet As FeatureSet, ByVal TimeRev As String) As Boolean
        Dim MyReturn As Boolean = False
        Dim VersObj As Version = Nothing
        Try
            If (Me.NtpOverride.HasFeature(FeatSet)) Then
                MyReturn = True
            ElseIf (Me.TimePosixByRev.FeaturePossible()) Then
                If (Not String.IsNullOrWhiteSpace(TimeRev)) Then
                    If (Version.TryParse(TimeRev, VersObj)) Then
                        If (VersObj IsNot Nothing) Then
                            If (Me.TimePosixByRev.HasFeature(VersObj)) Then
                                MyReturn = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return MyReturn
    End Function
    ''' <summary>
    ''' Needs the shell and must not use TCP FTP. After that, either the incomplete-message feature
    ''' being possible or a UPI model is enough.
    ''' </summary>
    Public Function UploadFilesPossible() As Boolean
        Try
            Dim MyReturn As Boolean = False
            If (Me._ShellEnabled = True) Then
                If (Me._CommSettings.UseTcpFTP = False) Then
                    If (Me._ChannelIncompleteMsg.FeaturePossible()) Then
                        MyReturn = True
                    ElseIf (Me._PropType = DeviceEnums.PropTypes.UPI) Then
                        MyReturn = True
                    End If
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Public Function UseEngineerDebug(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        ''''all boards display this when possible
        Dim MyReturn As Boolean = False
        ' The SIP conversion check is version-only, while the other two use the FeatureSet too;
        ' any one of the three gives True.
        If (Me.SIPEngConvert.HasFeature(VersObj)) Then
            MyReturn = True
        ElseIf (Me.IC_RtpTimeout.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        ElseIf (Me.OverrideOrigPage.HasFeature(FeatSet, VersObj)) Then
            MyReturn = True
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Builds on HasGroupAutoDTMF, then narrows UPI models to FXO page destination in Nortavio mode.
    ''' An unforced non-UPI model has already failed HasGroupAutoDTMF.
    ''' </summary>
    Public Function UseGroupAutoDTMF(ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
                                     ByVal PageDest As DeviceEnums.HW_PageDest,
                                     ByVal PageMode As DeviceEnums.UPIPageModes) As Boolean
        ' Repeats the ForceGroupAutoDTMF test because HasGroupAutoDTMF can pass either by force or
        ' through the UPI gateway path. Only the UPI path adds the page-destination and page-mode
        ' rule below.
        Try
            If (Me.HasGroupAutoDTMF(FeatSet, VersObj) = True) Then
                If (Me.ForceGroupAutoDTMF = True) Then
                    Return True
                ElseIf (Me.PropType = DeviceEnums.PropTypes.UPI) Then
                    ' Both conditions must hold. FXO in any other page mode, or another
                    ' destination in the required mode, gives False.
                    If (PageDest = DeviceEnums.HW_PageDest.FXO And PageMode = DeviceEnums.UPIPageModes.Nortavio) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' After HasGroupAutoSIP passes, a UPI model must be in Nortavio page mode. Every other prop type
    ''' passes.
    ''' </summary>
    Public Function UseGroupAutoSIP(ByVal FeatSet As FeatureSet, ByVal VersObj As Version, ByVal PageMode As DeviceEnums.UPIPageModes) As Boolean
        ' Every HasGroupAutoSIP gate, including the gateway check for UPI, still applies before
        ' the page-mode rule.
        Try
            If (Me.HasGroupAutoSIP(FeatSet, VersObj) = True) Then
                If (Me.PropType = DeviceEnums.PropTypes.UPI) Then
                    If (PageMode = DeviceEnums.UPIPageModes.Nortavio) Then
                        Return True
                    End If
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Combo or alternate configuration is enough on its own. Otherwise input-channel supervision
    ''' is needed, and that itself requires SingleConfig or MultiConfig. So a FixedInputs model
    ''' always returns False.
    ''' </summary>
    Public Function UseInputChannels(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        If (Me.ComboInputConfig.HasFeature(FeatSet, VersObj)) Then
            Return True
        ElseIf (Me.AltInputConfig.HasFeature(FeatSet, VersObj)) Then
            Return True
        ElseIf (Me.HasInputChannelSupervision(FeatSet, VersObj)) Then
            Return True
        End If
        Return False
    End Function
    Public Function UseGlobalDoorTime(ByVal VersObj As Version, ByVal NumRelays As Integer) As Boolean
        ''''NumRelays = rly | (ext rly) | (rly * firm spt)
        Dim MyReturn As Boolean = False
        ' DoorTime is a version-only gate. ForceDoorUnlock then wins outright, while
        ' SplitDoorUnlock needs at least one relay. For example, split with NumRelays 0 gives
        ' False.
        If (Me.DoorTime.HasFeature(VersObj)) Then
            If (Me.ForceDoorUnlock = True) Then
                MyReturn = True
            ElseIf (Me.SplitDoorUnlock = True And NumRelays > 0) Then
                MyReturn = True
            End If
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Only Standard relay style qualifies, then relay follow-DTMF must pass.
    ''' </summary>
    Public Function UseLocalDoorTime(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim MyReturn As Boolean = False
        If (Me.RelayStyle = DeviceEnums.RelayStyles.Standard) Then
            If (Me.RelayFollowDTMF.HasFeature(FeatSet, VersObj) = True) Then
                MyReturn = True
            End If
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Standard relay style with either follow-DTMF or DTMF relay configuration. So whenever
    ''' UseLocalDoorTime returns True, this also returns True.
    ''' </summary>
    Public Function UseLocalRelayTone(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim MyReturn As Boolean = False
        If (Me.RelayStyle = DeviceEnums.RelayStyles.Standard) Then
            If (Me.RelayFollowDTMF.HasFeature(FeatSet, VersObj) = True) Then
                MyReturn = True
            ElseIf (Me.RelayDtmfConfig.HasFeature(FeatSet, VersObj) = True) Then
                MyReturn = True
            End If
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Talkback values apply only to models without full duplex. For example, talkback passing with
    ''' full duplex present gives False.
    ''' </summary>
    Public Function UseTalkbackVals(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim MyReturn As Boolean = False
        If (Me.TalkbackVals.HasFeature(VersObj) = True) Then
            If (Me.FullDuplex.HasFeature(FeatSet, VersObj) = False) Then
                MyReturn = True
            End If
        End If
        Return MyReturn
    End Function
    ''' <summary>
    ''' Needs the SIPAutoDest version gate. For UPI models, FXOOutOrig is enough on its own, or
    ''' Nortavio mode with the gateway feature. For other models it is allowed only with FixedInputs,
    ''' so combo, alternate or single input configuration turns it off.
    ''' </summary>
    Public Function UseSIPAutoDest(ByVal FeatSet As FeatureSet, ByVal VersObj As Version, PageMode As DeviceEnums.UPIPageModes) As Boolean
        If (Me.SIPAutoDest.HasFeature(VersObj)) Then
            If (Me.PropType = DeviceEnums.PropTypes.UPI) Then
                If (Me.FXOOutOrig.HasFeature(FeatSet, VersObj)) Then
                    Return True
                ElseIf (PageMode = DeviceEnums.UPIPageModes.Nortavio) Then
                    If (Me.ValGateway_Main.HasFeature(FeatSet, VersObj)) Then
                        Return True
                    End If
                End If
            Else
                ' With FeatSet Nothing, GetInputConfigStyle can only return SingleConfig or
                ' FixedInputs, so only UseInputConfig can block the auto-destination here.
                If (Me.GetInputConfigStyle(FeatSet, VersObj) = DeviceEnums.InputConfigStyles.FixedInputs) Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

End Class
