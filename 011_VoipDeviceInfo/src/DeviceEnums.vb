''' <summary>
''' Defines the shared numeric vocabulary for device configuration. It covers copyable setting
''' items, feature groups and feature types, stored file kinds, code kinds, device kinds, scan and
''' state conditions, sign and clock options, network priority markings and log severities, plus one
''' structure of communication settings. Nothing here runs: each enum gives every name an integer,
''' either explicitly or by counting up by one from the previous member (zero for the first), so the
''' order of members is part of their values. Because the types sit in a Module, code in the same
''' namespace can name them without the module prefix. Several enums reuse a member name with a
''' different number, so a number read as one enum does not carry its name into another.
''' </summary>
Public Module DeviceEnums
    'CopyDevSettings mask values (MaskFlags group)
    Public Enum ItemsToCopy
        ''' <summary>
        ''' Members take consecutive implicit values from 0, so each is a position rather than a
        ''' power-of-two bit: ChnlAutoDest is 1, ChnlSecAutoDest 2 and ChnlCodecType 3. Inserting or
        ''' removing a member anywhere renumbers every member after it.
        ''' </summary>
        None
        ChnlAutoDest
        ChnlSecAutoDest
        ChnlCodecType
        ChnlFwdBusy
        ChnlFwdNoAnswer
        ChnlNumRings
        ChnlRecVol
        ChnlXmtVol
        ChnlVOX
        ChnlPreAnnounce
        ChnlPrivacyTone
        ChnlRingbackTone
        ChnlIncompleteMsg
        ChnlAuxInput
        ChnlDNDOverride
        ChnlIdleTimeout
        ChnlCallTimer
        ChnlSourceSettings
        ChnlSourcePermissions
        ChnlDestPermissions
        NetTimeServer
        NetBeacon
        NetSyslog
        NetAdvanced
        NetStunServer
        NetDHCP
        NetMask
        NetGateway
        NetDNS
        NetLocalAudioCtl
        PropLogLevel
        PropTimeSettings
        PropFmt24Hour
        PropPageDelays
        PropComments
        PropRelayCtl
        PropSIPActive
        PropGMCastActive
        TBSettings
        SIPUserName
        SIPSecret
        SIPRealm
        SIPServers
        SIPRegister
        SIPDNSSrv
        SIPOutbound
        SIPPort
        SIPIdleTimeout
        SIPCallTimer
        SIPAutoDest
        SIPSecAutoDest
        SIPNightRing
        SIPPreAnnounce
        SIPAnnounceTo
        SIPAudioGroups
        InputFunction
        InputValAuto
        InputValSec
        InputSIPAuto
        InputSIPSec
        InputDestCode
        InputSyslog
        InputActiveOn
        InputChannel
        InputAccessLevels
        InputSuperLocal
        ChnlSupervise
        ChnlMode
        SIPStorePlay
        ChnlGroupMems
        NetTOS
        SIPRelayTone
        InputGroupSelect
        FlasherAudio
        FlasherText
        HwOptionFlasher
        LedCtrl
        AutoAnsVoiceAnn
        HuntGroupDest
        SIPVideoPayload
        SIPRTPPortMain
        SIPRTPPortDual
        AppServerInfo
        VideoPhoneSys
        VideoDVR
        VideoAdvanced
        VideoDefaults
        SerialBaudRate
        SerialStopBits
        SerialParity
        SerialDataBits
        SerialFlowCtrl
        SerialTcpPorts
        StrobeGroup
        HwOptionPolycom
        PolycomAddrPort
        PolycomGroups
        HwOptionCistera
        CisteraAddrPort
        NetSIPExternIP
        SIPOptTimer
        SIPKeepAlive
        SIPBusyMsg
        SIPFwdBusy
        SIPAskGroup
        CisteraVolume
        SerialMaxConnect
        SerialConnectTimeout
        ChnlAutoDTMF
        FlasherUseGroups
        IC_Enabled
        IC_TimeCtrl
        IC_Servers
        HwOptionSynApps
        SynAppsServers
        SynAppsPort
        SignBrightMode
        SignBrightLevels
        SignRawVals
        SignEcoMode
        SignClockColor
        SignClockFormat
        ChnlAutoAnswer
        NetDHCPTimeout
        ChnlDisableSpeaker
        IC_ConfigSIP
        SNMP_Enabled
        SNMP_Port
        SNMP_Community
        SNMP_Location
        SNMP_Contact
        TLI_Desc
        TLI_Priority
        TLI_ActGroups
        TLI_ClearGroup
        ChnlSupCode
        ChnlSupMsg
        ChnlSupInterval
        GroundSupervise
        GroundSupCode
        GroundSupMsg
        GroundSupInterval
        SIPTransport
        TLI_Blink
        SignTextColor
        SignCountdown
        IC_RtpTimeout
        PropSpeakerType
        MQTT_Values
        SIPNightRingGroup
        SIPCallPriority
        SIPReqDialCode
        PropPageOverride

        ''' <summary>
        ''' The blank line above takes no value, so PropPageOverride is 153 and IC_SignFontColor
        ''' continues at 154.
        ''' </summary>
        IC_SignFontColor
        IC_ColorPriority
        SignBrightTiming
        ChnlDestInsecure
        NetLLMNR
        SIPAnalogFailover
        WebEnabled
        WebLoginDur
        ChnlPageVol
        NetVLAN
        SIP_SRTP
        SIP_ValidateCert
        ChnlExtRecVol
        ChnlExtXmtVol
        ChnlNoFwdTimeout
        SIPRingTimeout
        WiFi_Main
        WiFi_AP
        SIPRecVol
        SIPXmtVol
        NetIGMP
        FlasherOnCalls
        ChnlSupTestTime
        InputStrobeGroup
        InputStrobeDuration
        InputStrobeCancel
        ChnlRingToneValue
        ChnlDTMFTone
        CallStatus_Display
        CallStatus_EndPoint
        StealthMode
        StrobePriority
        VolOffset_RingTone
        VolOffset_Ringback
        VolOffset_Privacy
        VolOffset_PreAnn
        WebHttps
        GlobalPageVol
        SIPPassCode
        SIPKeyTimeouts
        SIPCtrlKeys
        AudioStatus
        ChnlCallQueue
        InputConfigFull
        InputSuperBase
        ChnlSecondSpkr
        VPHIdleTimeout
        VPHCallTimer
        VPHXmtVol
        VPHPassCode
        VPHKeyTimeouts
        VPHCtrlKeys
        SignLanguage
        InputSIPFwdRequest
        SIPNightRingTone
        SIPNightRingOffset
        SIPIntercomFwd
        InputValidityDelay

        ''' <summary>
        ''' InputValidityDelay ends the previous run at 211, and InputIgnoreBoot picks up at 212
        ''' after the blank line.
        ''' </summary>
        InputIgnoreBoot
        InputDNDPriority
        InputDNDDuration
        InputDNDNotify
        MCLoopBlocking
        InputSMAddress
        InputSMPlaylist
        InputSMProtocol
        InputSMToken
        WebPassHash
        CpyItm_UseSrvrTime
        ''' <summary>
        ''' AllSettings is 223 and sits mid-list, with thirty members after it ending at
        ''' VoipPageSoureServer = 253, so it does not mark the end of the items.
        ''' </summary>
        AllSettings
        ExtStatusDisplay
        CH_PrivacyGroups
        CH_CallStatus
        BrightnessRaw
        BrightnessExtra
        AltSIPPort
        SIPProxyIP
        SIPAndVideoRTPPorts
        AltSIPRTPPort
        SIPRelayToneSim
        SIPRelayControl
        SIPFwdBusyTrunk
        SIPRingOnHold
        SIPEAorEODisable
        SIPConnectTime
        MQTT
        InputMixMinusOptions
        MicLevelAdjust
        InputButtonTranslations
        OutputHWireSettings
        IntercomNetworkSettings
        ChanLinkSettings
        InputStandardFunctons
        CrosspointMapping
        AudioPattern1
        AudioPattern3
        AudioPattern4
        AudioPattern5
        AudioPattern6
        VoipPageSoureServer
    End Enum

    'control relay pickup/drop styles
    Public Enum RelayCtlModes
        ''' <summary>
        ''' Implicit values 0 to 3 match the explicit values of InputCtlModes name for name, so
        ''' InputPhone and Activator carry the same numbers in both enums.
        ''' </summary>
        InputPhone
        InputOnly
        PhoneOnly
        Activator
    End Enum

    'Control input pickup/drop styles
    Public Enum InputCtlModes
        ''' <summary>
        ''' These values are written out, so reordering the lines would not change them, unlike the
        ''' implicit numbering of RelayCtlModes.
        ''' </summary>
        InputPhone = 0 'watches Fwd status
        InputOnly = 1 'responds to active status of control input only 
        PhoneOnly = 2 'always on/off according to pickup state of phone system
        Activator = 3 '1 Clr 2 OffNormal (default), OffEmerg (StObyStnd), ON to activate - not active Normally and Emergency, ActiveOnWarning
    End Enum

    Public Enum InputStyles
        ''' <summary>
        ''' Standard through ClockGW are 0 to 4 here and in RelayStyles alike; only inputs have
        ''' UnifiedSwitches, at 5.
        ''' </summary>
        Standard
        Type848
        HybridCPU
        HybridAdmin
        ClockGW
        UnifiedSwitches
    End Enum

    Public Enum RelayStyles
        Standard
        Type848
        HybridCPU
        HybridAdmin
        ClockGW
    End Enum

    'Control relay pickup/drop style option
    Public Enum RelayDeactivateModes
        ''' <summary>
        ''' InputOnly through InputTimeLast are fixed at 0 to 3; ContinueActivation has no explicit
        ''' value and so becomes 4.
        ''' </summary>
        InputOnly = 0
        TimeoutOnly = 1
        InputTimeFirst = 2
        InputTimeLast = 3
        ContinueActivation
    End Enum

    'Sequence of Server acquisition on power-up
    Public Enum NtpOrders
        ''' <summary>
        ''' DHCPOnly is 0, so an unset field reads as DHCPOnly; StaticFirst is 3.
        ''' </summary>
        DHCPOnly
        StaticOnly
        DHCPFirst
        StaticFirst
    End Enum

    'Phone Address Style options
    Public Enum AddrStyles
        Unlimited
        IPOnly
        ShortHost
        AddrStyle_NoAddress
    End Enum

    'Number states For Devices
    Public Enum UserTypes
        PinOnly
        PinPasswd
        HotpTime
    End Enum

    'OtherSelect states for devices
    Public Enum VerifyTypes
        ''' <summary>
        ''' AllTypes is 0 and the list runs implicitly to VerifyScheduled at 48, so appending after
        ''' it keeps existing numbers while inserting shifts them.
        ''' </summary>
        AllTypes
        VerifySelected
        ChangePasswd
        ProgFirmware
        UpdateAll
        UpdateChanged
        UpdateSelected
        ResetAll
        ResetUpdated
        ResetSelected
        AssignIPAll
        AssignIPSelected
        VolumeAdjustAll
        UploadFiles
        DetectSerial
        ClearDNS
        FirmwareSelected
        UploadSelected
        TimeAdjust
        CertManage
        ShutdownDevice
        TimeZoneAdjust
        VolumeAdjustSelected
        ChannelPaging
        CSR_All
        CSR_Selected
        AllAddresses
        FirmwareAndBoot
        VerifyResets
        VerifyRecovery
        VerifyADMs
        VerifyIOCards
        VerifyStreamPorts
        StartStopTransmitters
        VerifyDinRly
        VerifyTempChecks
        VerifyClock
        VerifySerial
        ShowRealTime
        VerifyRealTime
        VerifyUpgradeKey
        VerifySwitches
        FactoryDefaults
        VerifyPrograms
        CheckVoipCalls
        VerifySipClientStartStop
        VerifySipTransport
        ShutdownTimes
        VerifyScheduled
    End Enum

    'Used for Startup File Classes
    Public Enum CodeMapStyles
        ''' <summary>
        ''' Unknown, Relay, Device and CtrlGroup are 0 to 3 both here and in CodeMapFormats, but
        ''' VirtRelay is 5 here and 7 there, so converting by number keeps the names only for the
        ''' first four.
        ''' </summary>
        Unknown
        Relay
        Device
        CtrlGroup
        HybridFunc
        VirtRelay
    End Enum

    Public Enum AccessLevels
        ''' <summary>
        ''' Normal is implicitly 0, NormalEmerg and Emergency are pinned at 2 and 5, and Ignore
        ''' follows at 6; 1, 3 and 4 name no level.
        ''' </summary>
        Normal
        NormalEmerg = 2
        Emergency = 5
        Ignore
    End Enum

    Public Enum StoreFwdTypes
        ''' <summary>
        ''' Live is 0, so a zero value means Live rather than StoreAndPlay.
        ''' </summary>
        Live
        StoreAndPlay
    End Enum

    Public Enum GlobalMemStates
        AlwaysShow
        NeverShow
        ShowWhenMembers
    End Enum

    Public Enum ConflictTypes
        ''' <summary>
        ''' ConflictUnknown is 0, the value of any unassigned field; the named conflicts run from 1
        ''' to ConflictEncryptComms at 17.
        ''' </summary>
        ConflictUnknown
        ConflictStatic
        ConflictGroup
        ConflictCID
        ConflictCodeTrans
        ConflictNetwork
        ConflictDialCode
        ConflictCodeLength
        ConflictIPAddr
        ConflictControlGroup
        ConflictVolumeOffsets
        ConflictSIPAddress
        ConflictLSSEndpoints
        ConflictScope
        ConflictStrobeSync
        ConflictFlashGroups
        ConflictFeatureDefs
        ConflictEncryptComms
    End Enum

    Public Enum FeatureStates
        ''' <summary>
        ''' NotSupported is 0, so an unset state reads as NotSupported rather than Unrecognized,
        ''' which is 3.
        ''' </summary>
        NotSupported
        Active
        NotSubscribed
        Unrecognized
    End Enum

    Public Enum FeatureGroups
        ''' <summary>
        ''' None is 0 and the groups count up to Scope at 44; existing numbers stay fixed only while
        ''' new members are appended after Scope.
        ''' </summary>
        None
        GlobalVals
        InformaCast
        SynApps
        SignDisplay
        Polycom
        SIPStandard
        SNMP
        ThreatLevels
        LineSupervision
        InputSupervision
        GroundSupervision
        SignCountdown
        MQTT
        ValGateway
        SIPEnhanced
        WebInterface 'Web Interface (HTTPS, Hashed Pswd)
        Codecs
        Security
        VLAN
        DeviceSupervision 'NOTE: also DeviceSettings group is actually used at times...
        CACert
        DevCert
        VolumeControls
        Inputs
        WiFi
        EncryptComms
        RelaySchedule
        CallStatus
        VolumeOffset
        VPH
        UTM
        ChHost
        Input
        SecurityDevices
        MultipleLineSupport
        CID
        HuntGroups
        Analog
        VoipServer
        AudioPatternsPart1
        AudioPatternsPart2
        InputGroupSelect
        ScheduleBlocks
        Scope
    End Enum

    Public Enum FeatureTypes
        ''' <summary>
        ''' Unknown is 0 and every member is implicit, so GB_VolumeControls lands on 100. Comment
        ''' lines such as the one before GB_RecVol take no value, making GB_RecVol 101 and GB_XmtVol
        ''' 102.
        ''' </summary>
        Unknown
        GB_Main
        IC_Main
        IC_Manual
        IC_TimeCtrl
        SynApps_Main
        Sign_Main
        Sign_ClockFormat
        Sign_ClockColor
        Sign_LightSensor
        Sign_FixedBrightness
        Sign_EcoMode
        GB_FullDuplex
        GB_NtpOverride
        GB_NtpDynamic
        GB_DefaultDHCP
        Polycom_Main
        IC_SIPSupport
        SIP_Main 'note: also used for basic SIP support in Output Controller devices
        SIP_TcpTransport 'note: also used for basic SIP TLS support in Output Controller devices
        GB_VoxRelay
        GB_HalfDuplex
        GB_SuperRelayDelay
        GB_ChannelSupervise
        GB_RelayDTMFConfig
        GB_PageOnlyChans
        GB_InputSupervise
        GB_ComboInputConfig
        SNMP_Main
        TLI_Main
        TLI_Count
        TLI_Colors
        SIP_RegStatus
        Sign_MaxBrightness
        SIP_MultiCall
        SIP_CallPriority
        LineSuper_Main
        LineSuper_Relay
        InputSuper_Main
        InputSuper_Relay
        GroundSuper_Main
        GroundSuper_Relay
        SIP_TransVisible
        SIP_ChannelMapping
        IC_NtpOnly
        IC_SnmpTraps
        SignCD_Main
        GB_DialCodeGroup
        GB_LockdownInput
        IC_RtpTimeout
        GB_SpeakerType
        MQTT_Main
        ValGateway_Main
        SIP_Enhanced
        SIP_NightRingEnhanced
        Web_Main 'HTTPS & Hashed Password
        SIP_TrunkDialCode
        GB_OverrideOrigPage
        Codecs_G711
        Codecs_G722
        Codecs_G711_G722
        IC_SignFontColor
        IC_ColorPriority
        Sign_TimedBrightness
        GB_OutputFilter
        GB_SyslogTcp
        Secure_Main
        Secure_Source
        Secure_Dest
        Secure_AcceptInsecure
        GB_LLMNR
        SIP_AnalogFailover
        Web_HashedPass
        GB_LiveTimeAdjust
        GB_DualVolumeControl
        GB_NtpMultiServers
        GB_AltInputConfig
        GB_EmailSSL
        VLAN_Main
        VLAN_Static
        VLAN_LLDP
        VLAN_DHCP
        GB_FwdNoAnswer
        DevSuper_Main
        DevSuper_IPMode
        DevSuper_CodeMode
        SIP_NightRingStandard
        SIP_TLSTransport
        SIP_SRTP
        CACert_Main
        CACert_Script
        CACert_Slots
        CACert_MaxSize
        CACert_Extension
        DevCert_Main
        DevCert_Script
        DevCert_Slots
        DevCert_MaxSize
        DevCert_Extension
        Codecs_Main
        GB_VolumeControls
        'separate volume control sources
        GB_RecVol
        GB_XmtVol
        GB_ChnlPageVol
        GB_ExtRecVol
        GB_ExtXmtVol
        GB_NoFwdTimeout
        SIP_RingTimeout
        Inputs_Main
        Inputs_VolumeUpDown
        WiFi_Main
        WiFi_AP
        GB_FXOOutOrig
        ValGateway_AutoDTMF
        SIP_Volumes
        GB_IGMPKeepAlive
        IC_DNSSrv
        GB_FlashOnCalls
        GB_LineOutToggle
        LineSuper_Self
        SIP_AutoDTMF
        GB_FollowDTMF
        SIP_TrunkMultiDest
        Inputs_BootDelay
        SynApps_Input
        EncryptComms_Main
        GB_RingTones
        'Relay Scheduled Activation
        RelaySched_Main
        RelaySched_Events
        GB_DTMFTone
        'Poly/Cist call status display
        CallStatus_Main
        CallStatus_Display
        CallStatus_EndPoint
        GB_CallAnswerInput
        GB_StealthMode
        GB_LockdownList
        GB_StrobePriority
        'Volume Offsets
        VolOffset_Main
        ''' <summary>
        ''' Counting across the interleaved headings, GB_RingTones is 126, RelaySched_Main 127,
        ''' CallStatus_Main 130, VolOffset_Main 137 and VolOffset_RingTone 138;
        ''' ExtendedSuperviseCodeSet ends the list at 215.
        ''' </summary>
        VolOffset_RingTone
        VolOffset_Ringback
        VolOffset_Privacy
        VolOffset_PreAnn
        Web_Https
        GB_ServerInputs
        GB_CodeList
        GB_GlobalPageVol
        GB_AudioStatus
        GB_DialToneType
        GB_FXOOutVolume
        GB_DisableCallQueue
        GB_RelayPriority
        Inputs_ValidityDelay
        DevCert_CSR
        GB_SecondarySpeaker
        GB_ChnlSecAutoDest
        VPH_Main
        SignCD_Relay
        Sign_Language
        Inputs_SIPFwdRequest
        SIP_NightRingTone
        SIP_NightRingOffset
        SIP_IntercomFwd
        Inputs_IgnoreBoot
        GB_AutoDTMFDes
        UTM_Main
        UTM_MaxRoutes
        Inputs_DND
        GB_ExtSuperList
        UTM_LoopBlocking
        GB_CodeTranslation
        Inputs_SiteManager
        SIP_TrunkMode
        LanSecurityUseChannelKey
        ChannelHost
        Control
        IPMic
        DeviceSoftware3
        AnnunciatorSupport
        DeviceMonitoring
        Ethernet100Mb
        Ethernet1Gb
        BuiltMWire
        DeviceSoftware
        FeatureLicense
        DispatchConsole
        DispatchStrobe
        ECSupport
        GPIOSupport
        AudioPriority
        SirenSupport
        RCAControl
        StaticCacheSize
        StaticCaching
        VirtualCOM
        UtilityMode
        SystemControl
        RS232to485Support
        CodeTransmit
        MultiSelect
        SubscribeCodes
        FeatStrVal_ColorIcText
        Fixed9600Baud
        InputConfig
        SerialCards
        VoipSettings
        NumRT_RingTones
        NumRT_RingbackTones
        NumRT_PrivacyTones
        NumRT_PreAnnTones
        SignTextColors
        SIP
        HWAssign
        UPI
        DisplayEncryptionCodeSet
        LockdownCodeSet
        ExtendedSuperviseCodeSet
    End Enum

    'NOTE: matches value in FeatureHdrs.h of C++ Code
    Public Enum FileStoreTypes
        ''' <summary>
        ''' Member order alone fixes these values at 0 to 3, with DeviceCommand = 3, so moving a
        ''' line changes the number it stands for.
        ''' </summary>
        Unknown
        SystemAccess
        CpuInfo
        DeviceCommand
    End Enum

    Public Enum VoipFiles
        ''' <summary>
        ''' Unknown is 0 and members count up to ExtSuperList at 109; for example SIP is 16.
        ''' </summary>
        Unknown
        Factory
        ToolData
        Channel
        Input
        Relay
        Groups
        Cache
        Network
        System
        CIDRinging
        CodeTrans
        Comments
        Dev848
        Sys848
        Group848
        SIP
        GroupDTMF
        GroupNames
        Password
        CodeList
        SchedInfo
        TimeZones
        GroupMems
        BoxList
        Nortel
        NortelMaps
        SIPTrunk
        SIPList
        Users
        SecureGroups
        Failover
        ScopeDefs
        GroupScope
        RouterInputs
        RouterOutputs
        LSS_VEM
        LSS_RGM
        LSS_Accessory
        LSS_Inputs
        LSS_Relays
        LSS_AudioInputs
        LSS_AudioOutputs
        LSS_Nacs
        LSS_ZoneAnnunciators
        SPICards
        SPIActive 'needed for polycom
        SPIChannels
        SPIInputs
        HybridProps
        HybridInputs
        HybridRelays
        AdminProps
        Flashers
        LedCtrl
        VirtRelays
        VideoDef
        VideoCfg
        SerialProps
        Strobe
        Polycom
        Clock
        VipRunStp
        SubnetMask
        Gateway
        DNS1
        DNS2
        VersionInfo
        Cistera
        EngrInfo
        BeaconString
        EngineerDebug
        ScanData
        RecoveryData
        AuxInputs
        InformaCast
        ICServerCfg
        Features
        SynApps
        Sign
        SystemAccess
        RCAProps
        ComboInputs
        SNMP
        ThreatLevels
        SIPRegStatus
        Countdown
        MQTT
        HWSettings
        UPIProps
        WebInterface
        ClockGW
        DevSuper
        CACert
        DevCert
        CpuInfo
        ValNetInfo
        VMInfo
        SIPGroupDTMF
        EncryptInfo
        UsedCodes
        RelaySchedule
        LockdownList
        Inetd
        CSR_Gen
        DeviceCSR
        VPH
        SIPIntercom
        SshVersion
        ExtSuperList
    End Enum

    '***NOTE: Add/remove from DeviceFilePath()
    'matched to NetPorts.h Command enums
    Public Enum NetAddrTypes
        ''' <summary>
        ''' Unknown is 0 and Debug is 5; these values come only from member order.
        ''' </summary>
        Unknown
        V1Ctl 'Term Command version
        V2Ctl 'XML Interface, Toolbar
        V2Audio 'binary push-to-talk, tone-guard
        Setup 'various setup - linux, PCU, nuke 
        Debug 'Debug message socket
    End Enum

    Public Enum NetPortTypes
        ''' <summary>
        ''' Unlike NetAddrTypes, the setup and debug kinds each have a secondary entry, so SetupPort
        ''' is 4, SecSetupPort 5, DebugPort 6, DebugSecPort 7 and RouterPort 8.
        ''' </summary>
        Unknown
        V1CtlPort
        V2CtlPort
        V2AudioPort
        SetupPort
        SecSetupPort
        DebugPort
        DebugSecPort
        RouterPort
    End Enum

    Public Enum CodeCategories
        ''' <summary>
        ''' AllCodes is 0, the value of an unset category; the list ends with Device at 12.
        ''' </summary>
        AllCodes
        Channel
        AudioGroup
        ControlGroup
        PhoneBook
        CIDRinging
        CodeTrans
        AutoDest
        CallForward
        IOMapping
        Other
        Supervision
        Device
    End Enum

    Public Enum ChannelModes
        Talkback
        OneWay
        LineLevel
    End Enum

    Public Enum Codecs
        ''' <summary>
        ''' G711 is implicitly 0 and G722 is pinned at 2, so 1 names no codec; G711_G722 is 3 and
        ''' CODEC_UNDEF follows at 4.
        ''' </summary>
        G711
        G722 = &H2
        G711_G722 = &H3
        CODEC_UNDEF
    End Enum

    Public Enum SearchCategories
        ''' <summary>
        ''' Numbering starts at 1, so 0, the default of an unassigned variable, matches no category;
        ''' SIPPhoneNum is 7.
        ''' </summary>
        BoxName = 1
        MacNum
        IPAddr
        HostName
        DialCode
        ChannelDesc
        SIPPhoneNum
    End Enum

    Public Enum NtpCorrectTypes
        None
        TimeBased
        Interval
    End Enum

    Public Enum SyslogTransport
        UDP
        TCP
    End Enum

    Public Enum SecureTypes
        ''' <summary>
        ''' Unknown is 0, and Group, the last member, is 5.
        ''' </summary>
        Unknown
        User
        Port
        Source
        Dest
        Group
    End Enum

    Public Enum CommStates 'Communication states
        ''' <summary>
        ''' Unknown is 0 and Indeterminate is 5, with AlwaysSecure and AlwaysUnsecure at 3 and 4
        ''' between the plain states and Indeterminate.
        ''' </summary>
        Unknown
        Secure
        Unsecure
        AlwaysSecure
        AlwaysUnsecure
        Indeterminate
    End Enum

    Public Enum InputFuncsHybridCPU
        ''' <summary>
        ''' NotActive is 0 in this and the other hybrid and clock gateway function enums, whereas
        ''' InputFuncsStnd and RelayFuncsStnd use 255 for NotActive.
        ''' </summary>
        NotActive
        StealthMode
        SystemTime
        ''' <summary>
        ''' CrisisMode is 3 here but 4 in RelayFuncsHybridCPU and InputFuncsHybridAdmin and 2 in
        ''' RelayFuncsHybridAdmin, so the number alone does not identify it.
        ''' </summary>
        CrisisMode
        GlobalMicOnOff
        LocalMicOnOff
    End Enum

    Public Enum RelayFuncsHybridCPU
        Manual
        ClockCtrl
        CardFault
        WireFault
        CrisisMode
        EmergGroup
    End Enum

    Public Enum RelayFuncsHybridAdmin
        Manual
        Momentary
        CrisisMode
    End Enum

    Public Enum RelayFuncsClockGW
        Manual = 0 'force to off on power-up
        ClockCtrl = 1 'synced to active clock (force off on power-up?
        NTPFailure = 2 'Activator relay - will be manual setting for now
        Schedule = 3 'Relay Scheduled Act
    End Enum

    Public Enum InputFuncsHybridAdmin
        NotActive
        PlayAux1
        PlayAux2
        CtrlRelay
        CrisisMode
    End Enum

    Public Enum InputFuncsClockGW
        NotActive
        CtrlRelay
        ''' <summary>
        ''' SystemTime is 2 here, the same number it has in InputFuncsHybridCPU.
        ''' </summary>
        SystemTime
    End Enum

    Public Enum InputFuncsStnd
        ''' <summary>
        ''' Values are explicit and leave gaps: 1, 2, 5, 6 and 13 name no function.
        ''' </summary>
        AudioOnOff = 0
        CallSwitch = 3
        CallSwitchEmerg = 4
        CallSwitch904 = 7
        ExtSupervision = 8
        PushToPage = 9
        VolumeUp = 10
        VolumeDown = 11
        GroupSelect = 12
        Countdown = 14
        Lockdown = 15
        PushToStrobe = 16
        ToggleStrobe = 17
        StrobeTimer = 18
        SynAppsControl = 19
        CallAnswer = 20
        DoNotDisturb = 21
        SiteManager = 22
        ''' <summary>
        ''' Strobe, CallerAction and AnnounceRemote are aliases equal to StrobeTimer 18,
        ''' ExtSupervision 8 and SiteManager 22. Converting 18 to text can therefore yield either of
        ''' its two names.
        ''' </summary>
        Strobe = StrobeTimer
        CallerAction = ExtSupervision
        AnnounceRemote = SiteManager
        ''' <summary>
        ''' NotActive is &amp;HFF, 255, and the members after it continue implicitly, so Silence is
        ''' 256 and Monitor 260, values larger than one byte holds.
        ''' </summary>
        NotActive = &HFF
        Silence
        AnalogCapable
        PwrLoss
        BlockingErr
        Monitor
    End Enum

    Public Enum RelayFuncsStnd
        ''' <summary>
        ''' The explicit values leave 4, 5 and 7 unnamed, and NotActive is 255 as in InputFuncsStnd.
        ''' </summary>
        OnCall = 0
        FollowDTMF = 1
        OnDTMF = 2
        OnRtpVox = 3
        FollowInput = 6
        Supervise = 8
        ActiveRing = 9
        WireSupervise = 10
        FollowCountdown = 11
        NotActive = &HFF
    End Enum

    Public Enum VolumeTypes
        None
        RecVol
        XmtVol
        PageVol
        ExtRecVol
        ExtXmtVol
    End Enum

    Public Enum AutoNumTypes
        Disabled
        Absolute
        Sequential
    End Enum

    Public Enum SpeakerTypes
        ''' <summary>
        ''' DefaultSpeaker is 2, so an unset field reads as Type25Volt, which is 0.
        ''' </summary>
        Type25Volt
        Type45Ohm
        DefaultSpeaker
    End Enum

    Public Enum SignColors
        ''' <summary>
        ''' Numbering starts at 1, so 0 names no color; GrnAmbr is 8.
        ''' </summary>
        Red = 1
        Green
        Amber
        White
        Cyan
        Magenta
        Blue
        GrnAmbr
    End Enum

    Public Enum SignFonts
        ''' <summary>
        ''' Fonts start at 1, so 0 names none; f7x5 is 3.
        ''' </summary>
        Medium = 1
        Large
        f7x5
    End Enum

    Public Enum SignLanguages
        ''' <summary>
        ''' English is 1 and Russian 8; 0 names no language.
        ''' </summary>
        English = 1
        Spanish
        French
        German
        Italian
        Korean
        Ukrainian
        Russian
    End Enum

    '***NOTE: Must match CPauseDelays::EPauseIndex in source
    Public Enum SignHours
        ''' <summary>
        ''' Each member's implicit value is its hour on a 24-hour clock: noon is 12, threePM 15 and
        ''' elevenPM 23.
        ''' </summary>
        midnight '0 = default on Device
        oneAM
        twoAM
        threeAM
        fourAM
        fiveAM
        sixAM
        sevenAM
        eightAM
        nineAM
        tenAM
        elevenAM
        noon
        onePM
        twoPM
        threePM
        fourPM
        fivePM
        sixPM
        sevenPM
        eightPM
        ninePM
        tenPM
        elevenPM
    End Enum

    Public Enum FlashStyles
        ''' <summary>
        ''' None is 0, and Both (3) equals Audio (1) Or Text (2) numerically.
        ''' </summary>
        None
        Audio
        Text
        Both
    End Enum

    Public Enum HW_PageSource
        ''' <summary>
        ''' FXO is 0 in both HW_PageSource and HW_PageDest, while the other member, FXS or Speaker,
        ''' is 1.
        ''' </summary>
        FXO
        FXS
    End Enum

    Public Enum HW_PageDest
        FXO
        Speaker
    End Enum

    Public Enum DevConditionTypes
        ''' <summary>
        ''' AnyDevice is 0, not None, so a default-initialized field reads as AnyDevice; None sits
        ''' mid-list at 141, NotSet at 180, and SyncLeaderConflict ends the list at 230.
        ''' </summary>
        AnyDevice
        AllowNetChange
        BoxList
        BoxListIP
        ChannelAutoDest
        ChannelAuxInput
        ChannelFwdBusy
        ChannelFwdNoAnswer
        ChannelIncompleteMsg
        ChannelRecVol
        ChannelXmtVol
        ChannelPreAnnounce
        ChannelRingbackTone
        ChannelSecAutoDest
        ChannelVolumes
        CIDRinging
        CodeList
        CodeTranslation
        ControlGroups 'input & relay
        ExcludeFromCodeList
        ExtSuperInput
        GMCastActive
        GroupCache
        GroupMembers
        GroupMemList
        GroupMulticast
        ServerInputs
        LSSDevice
        NeedsFirmware
        PrivacyTone
        RealTimeVolume
        RouterVals
        ScopeDefs
        SecureDest
        SecureSource
        SIPActive
        SIPAddressItem
        SIPAddressList
        SIPAdvanced
        SIPSettings
        SIPTrunk
        StaticCache
        UploadFiles
        Use848Values
        UseInputConfig
        UseSchedInfo
        UsesCodes
        VolumeOffsets
        ExcludeFromCache
        AutoDestItem
        OneWayFlag
        AllowClearDNS
        HasSerialCards
        AlwaysSecure 'SIP Secure/UnSecure or Cistera/SynApps ports
        RelayCtlReset
        Ext848Values
        UseHuntGroups
        HasStrobeProps
        Polycom 'Polycom; Falcon/Cobra/Hawk always use SIP settings
        Cistera 'Cistera Settings
        StrobeAdvanced
        FlashGroups
        InformaCast
        SIPPreAnnBasic
        DefaultDHCP
        SNMP 'any SNMP support
        LineSupervision
        InputSuper_Main
        GroundSuper_Main
        HasUPIProps
        DevSuper_CodeMode
        StaticFull
        StaticUsed
        EncryptComms
        LockdownList
        DevCert_CSR
        ExtSuperList
        Flashers
        NonNeighborBoxes
        DialCodesSet
        CodeTransChange
        VoipBoxesOnly
        FKBasedControlInt
        IC_Server
        LongAuxTones
        AddressCalls
        AdjProxy
        AudioMaster
        AudioMonitor
        AudioPlay
        AutoSerial
        Built100G
        Built1G
        Built485
        BuiltMWire
        CallTerm
        CardInfo
        CHMC48
        CICode
        CodeMapping
        Channelize
        DelaySettings
        DevVolumeOffset
        DirAnn
        DispatchConsole
        DispatchStrobe
        ECSupport
        EncryptionSupport
        EthernetSpeed
        FailSafe
        FlashOverrideBox
        GatewaySupport
        GlobalPause
        GPIOSupport
        GroupPriority
        GroupSiren
        GSMCellSupport
        HHPGPIO
        HiddenOutputs
        IPCamBasic
        IPRelayAudio
        IPRelayControl
        Serial485
        SpeedDial
        StaticCaching
        TimeZones
        SerialCM108
        SerialCM14
        SerialCM200
        SerialCM300
        DialList
        Groups006Or008
        GroupingBoard24x
        ChimePackIpBell
        Voip
        Lockdown
        HasExtendedSuperPages
        VariableMultiplex
        ConferenceKeypad
        CanSetGroupNames
        MultiCast
        ''' <summary>
        ''' None has the value 141 only because of its position, so adding or removing any earlier
        ''' member changes it.
        ''' </summary>
        None
        AlarmCall
        SectionAlarmCall
        ForwardBusy
        AnnZoneCode
        SupervisionDial
        SupDialFailure
        GlobalSupervision
        DevSupCustomDial
        Input848
        BoxListsChanged
        ActiveAudioGroupMemberships
        ActiveAudioGroups
        SecureSystemAudioGroups
        SecurityEncrytion
        SuperList
        GroupMemList_FullList
        UsesGroupMacsStart
        G2I_O
        DiscOrNotMine
        LocalPolycom
        LocalBox
        RelayCfgChg
        HasRelayCtl
        SecureNetaxPortsLatest
        SecureNetaxLatest
        UpdateSecureGroupMap
        ModSecure
        RXOnTranslateForward
        DCT_SerialCardsDetected
        SIPAddrListUpdateFailed
        SIPAddrListUpdateOverride
        GroupsChgOnly
        SIPConditions
        NoNightRing
        Value_SNMP
        HasChildIfValid
        IsExcludedFromCache
        DevTypeHasLiveAudio
        NotSet
        MissingBoxList
        MissingSipLit
        MissingEncList
        MissingLockdownList
        MissingExtSuperList
        Documus
        BoxMeetsVersion
        NotAssignedGroup
        SipModuleWithRTP
        ExcludeLiteOrMater
        ExcludeCacheType
        XcodePts
        AllXcodeTypes
        VoipBox
        AllCisteras
        DevGroupDefaultGroup
        NotPrimaryDevice
        CodeMapCacheStatic
        ScanCodeSettings
        HasFlashers
        HasNonScopedGroups
        HasScopedGroups
        HasGroupMulticast
        RELGchg
        ParamLists
        UnexpectedCodeListMatches
        PointsToExcludedObject
        DeviceIsOubox
        ToneDetected
        ToneMissing
        IsGateway
        IsPARecorder
        IsPanicBox
        CannotBeGrouped
        HasGMCast
        HasSIP
        DevCondition_SL_DialStringChange
        DevCondition_CodeTableChange
        DevCondition_ConfigModification
        StaticCacheBad
        ExpandedGroups
        CodeListsBad
        BoxListBad
        ClockSettings
        ItemMemberList
        MemberGroupListBad
        Groups
        HSLockdown
        SilenceSched
        SyncLeaderConflict
    End Enum

    Public Enum RPDestTypes
        ''' <summary>
        ''' SIP_Only is 0, so an unset destination reads as SIP_Only.
        ''' </summary>
        SIP_Only  'used when MC_PAGE_MC is not active
        PageInput_Only 'used when DestCode exists
        SIP_PageInput 'SIP goes to input port via InputDest code
        PageInput_SIP 'Input port DestCode activates SIP address when SIP activated
    End Enum

    'state conditions for operation of devices
    Public Enum StateConditionTypes
        ''' <summary>
        ''' StateForAny is 0 and the list runs to AllStatesButNotInitialized at 41.
        ''' </summary>
        StateForAny
        StateForAssignIP
        StateForFirmware
        StateForGettingFiles
        StateForReset
        StateForSelectScan
        StateForUpdate
        StateForChangePasswd
        StateForVerifiy
        StateForBoxListRec
        StateForVolumeAdjust
        StateForUploadFiles
        StateForDetectSerial
        StateForClearDNS
        StateForReplace
        StateForCommandShell
        StateForTimeAdjust
        StateForCertManage
        StateForTimeZone
        StateForChannelPaging
        RequiresServiceComm
        Offline_PhoneSysOnline
        BoxListsChanged
        FullyScanned
        VOXEnabled
        BoxNeedsCey
        UseChangesOnly
        CIDRinging
        StateEnabled
        RecoveredOnly
        Stopped
        Operating
        OpReInitNR
        OperatingOnly
        AnyReInit
        ResetOrReInit
        Programs
        VerifySipStartStop
        OpRlyShutNoReInit
        OpRlyNoReInit
        Scheduled
        AllStatesButNotInitialized
    End Enum

    Public Enum ScanStates
        ''' <summary>
        ''' StateUnknown is 0, the value of an unscanned default; StateFailover closes the list at
        ''' 16.
        ''' </summary>
        StateUnknown
        StateVersOK
        StateToolOld
        StateGotFiles
        StateLoaded
        StateRescan
        StateIPConflict
        StateFirmOld
        StateBadPasswd
        StateNeedsFirmware
        StateIgnored
        StateScanFound
        StateShowOnly
        StateBadPasswdLocked
        StateRemoved
        StateReplaced
        StateFailover
    End Enum

    Public Enum CodeMapModes
        Unknown
        ControlItem
        FollowItem
    End Enum

    Public Enum CodeMapFormats
        ''' <summary>
        ''' The first four values match CodeMapStyles; from 4 on, the hybrid formats take the
        ''' numbers, which pushes VirtRelay to 7 and DialCodeOnly to 20.
        ''' </summary>
        Unknown
        Relay
        Device
        CtrlGroup
        HybridStnCtrl
        HybridStnFollow
        HybridSysFollow
        VirtRelay
        Relay848
        Partition
        Alphabetic
        PeerCode
        TextMap
        WavPrompt
        SimpleEightDigit
        PlxExt
        LexExt
        FenExt
        Plx
        DevicePath
        DialCodeOnly
    End Enum

    ' list items for control group (must match enum 'CommandIdsInGroup[] in Cpp file
    Public Enum HybridStnCtrlFuncs
        ''' <summary>
        ''' HandsFree is 0 here but 2 in HybridStnFollowFuncs.
        ''' </summary>
        HandsFree
    End Enum

    Public Enum HybridStnFollowFuncs
        SwitchInput
        HandsFreeOrGroup
        HandsFree
        GroupPage
        CallButton
    End Enum


    ' list items for control group (must match enum 'CommandIdsInGroup[] in Cpp file
    Public Enum HybridSysFollowFuncs
        ''' <summary>
        ''' Relay1 to Relay4 take 0 to 3, so relay n has value n - 1; MicInput is 4 and StealthMode
        ''' 5.
        ''' </summary>
        Relay1
        Relay2
        Relay3
        Relay4
        MicInput
        StealthMode
    End Enum

    Public Enum CodeMapDevTypes
        Device
        Server
        Console
    End Enum

    Public Enum CodeListItemTypes
        ''' <summary>
        ''' Group, on the line after SystemsPortal, is 13. The same name appears in CodeTypes with a
        ''' different number, and the two do not clash because each belongs to its own enum.
        ''' </summary>
        Unknown
        Channel
        Input848
        Relay848
        AuxInput
        IOControl
        RelayStnd
        AzanConfig
        RelayTimer
        AzanModes
        SupExtNum
        SystemsDirector
        SystemsPortal
        Group
        ideviceResponse
        idialCode
        idialCodeReplace
        Dial
        DialTone
        NewDial
        MusicOnHold
        PagingOnHold
    End Enum

    Public Enum CodeTypes
        ''' <summary>
        ''' The code ranges in the comments are not held in the values: the members simply count
        ''' from 0, so ChannelCode is 1 and StaticCacheCode 2. Group, after Unicast at 70, is 71,
        ''' and idevResponse closes the list at 90.
        ''' </summary>
        UnknownCode
        ChannelCode 'channels 1 - 400
        StaticCacheCode 'static cache 500 - 999
        GroupCacheCode 'Group paging (+ channel cache) 1500 - 1999
        TranslateCode 'Code Translation to server 1000 - 2999
        AutoDestCode 'Auto-Destination 1200 - 1699
        FwdBusyCode 'Channel Forward if Busy 1700 - 1999
        FwdNoAnswerCode ' 2500-2799
        CIDDestCode 'Caller ID Destination 3100 - 4200, 8500-8999 (0-499)
        TranslateDestCode
        ControlGroupCode ' *** Not currently used
        SuperInputFuncCode
        InputControlItem
        RelayFollowCode
        ControlGroupMemCode
        SecAutoDestCode
        CodeListChannelCode 'code list: some code lists used on channels
        InputValAutoCode
        InputValSecCode
        SystemAccessCode 'Code list list of stations for system access
        InputControlGroup
        VirtRelayCode
        HuntGroupCode
        AuxInputCode 'Status Inputs only
        IOControlCode
        CodeListAuxCode 'Used on input 1-100
        CodeListIOCode
        SuperChannelCode
        SuperInputChnlCode
        SuperGroundCode
        SuperItemCode 'for extended super codes that can be used for any function
        LockdownCode 'Radio media code for Admin program only
        SIPIntercomCode
        AutoAttnDest
        Code_RCAList
        ButtonCodes
        InputAnnZones
        FunctionalGroupCodes
        InputDestination
        CustomDialAlarm
        HybridDialCode
        ActivateDialCode
        SpeedDial
        PriorityCode
        AutoPaging
        AudioCodeTrans
        ModuleAudio
        DynamicExpansionInput
        DynamicExpansionInputModule
        InputSupervisory
        IOCodeSet
        InputCallFwd
        MonitorLED
        MonitorTransfer
        MonitorCallFwd
        CallFwd
        DynamicExpansionCallFwd
        IOAutoDest
        ModuleIOCodeSet
        DynamicExpansionCodeSet
        ThreatProcedure
        SPInputProcExecGroupID
        PhoneBook
        SPInputProcExecDI
        SPInputProcExecNoDI
        Preset
        CodeTransmit
        ProcedureSteps
        SPInputProcExecution
        CallList
        Unicast
        Group
        HybridAccess
        vircd
        SystemsDirector
        SystemsPortal
        CodeListDirector
        CodeListPortal
        hd
        ovr
        HybridRule
        RelayAssign
        RelayGroupEntry
        Extension
        CallSign_1
        SubCode_4
        Mixer_2
        ctScreen
        ctVirt
        idialCodeReplace
        idevResponse
    End Enum

    Public Enum IP_Precedence
        ''' <summary>
        ''' CS0 to CS7 are 0 to 7, the three-bit precedence; multiplying by 8 gives the matching
        ''' class selector in DSCP_Vals, for example CS5 × 8 = 40.
        ''' </summary>
        CS0
        CS1
        CS2
        CS3
        CS4
        CS5
        CS6
        CS7
    End Enum

    Public Enum DSCP_Vals
        ''' <summary>
        ''' These are six-bit DiffServ code points. Each AF value is 8 × class + 2 × drop level, so
        ''' AF31 = 24 + 2 = 26 and AF43 = 32 + 6 = 38.
        ''' </summary>
        EF = 46
        VA = 44
        AF11 = 10
        AF12 = 12
        AF13 = 14
        AF21 = 18
        AF22 = 20
        AF23 = 22
        AF31 = 26
        AF32 = 28
        AF33 = 30
        AF41 = 34
        AF42 = 36
        AF43 = 38
        CS0 = 0
        CS1 = 8
        CS2 = 16
        CS3 = 24
        CS4 = 32
        CS5 = 40
        CS6 = 48
        CS7 = 56
    End Enum

    Public Enum DSCP_Bytes
        ''' <summary>
        ''' Each byte is the matching DSCP_Vals value shifted left two bits into the upper six bits
        ''' of the IP type-of-service byte: EF 46 × 4 = 184 = &amp;HB8, AF11 10 × 4 = 40 = &amp;H28,
        ''' CS7 56 × 4 = 224 = &amp;HE0.
        ''' </summary>
        EF = &HB8
        VA = &HB0
        AF11 = &H28
        AF12 = &H30
        AF13 = &H38
        AF21 = &H48
        AF22 = &H50
        AF23 = &H58
        AF31 = &H68
        AF32 = &H70
        AF33 = &H78
        AF41 = &H88
        AF42 = &H90
        AF43 = &H98
        CS0 = 0
        CS1 = &H20
        CS2 = &H40
        CS3 = &H60
        CS4 = &H80
        CS5 = &HA0
        CS6 = &HC0
        CS7 = &HE0
    End Enum

    Public Enum DayNightModes
        Unknown
        DayMode
        NightMode
    End Enum

    Public Enum ParentStyles
        None
        Always
        CacheOnly
        CacheByFeature
    End Enum

    Public Enum UPIPageModes
        ''' <summary>
        ''' Analog is 0, so a zeroed field reads as Analog; NotSet and Cleared come later, at 2 and
        ''' 3.
        ''' </summary>
        Analog
        Nortavio
        NotSet
        Cleared
    End Enum

    Public Enum UPIDialToneTypes
        Standard
        Alternate
    End Enum

    ''' <summary>
    ''' Timeout mode of the absolute and silence timeouts in the UPI hardware settings. The
    ''' hardware default of 0 means the device has no editable timeout. Flags 0 (Base), 1 (Ext8) and
    ''' 2 (Ext4) give fixed timeouts; 3 (Use Absolute Timeout) uses the stored ones.
    ''' </summary>
    Public Enum PhoneTimeouts
        ''' <summary>
        ''' Only the use-stored-timeouts case has a name here; the summary's values 0 to 2 exist
        ''' only as raw numbers.
        ''' </summary>
        Timeout = 3
    End Enum

    Public Enum ClockFormats
        'ver 1.00 of VoipReatimeProtocol
        Split12SecPM = 1
        ''' <summary>
        ''' The version 1 formats fill 1 to 15 (&amp;HF), with Split12SecPM at 1, so 0 names no
        ''' format.
        ''' </summary>
        SplitMilSmallSec = &H2
        Medium12Sec = &H3
        MediumMilSec = &H4
        Medium12PM = &H5
        MediumMil = &H6
        Small12Sec = &H7
        SmallMilSec = &H8
        Split12SecPMDate = &H9
        SplitMilSecDate = &HA
        Large12PM = &HB
        LargeMil = &HC
        Wide12PM = &HD
        WideMil = &HE
        Wide12Sec = &HF
        ' New with version 2.00
        Blank = &H10
        SingleDot = &H11
        Multi12LongDateTime = &H12
        Multi12TimeLongDate = &H13 'same as 12LongDTSent
        MultiMilLongDateTime = &H14
        MultiMilTimeLongDate = &H15
        Split12MedSec = &H16
        SplitMilMedSec = &H17
        Split12PMDate = &H18
        Multi12TimeShortDate = &H19
        Multi12ShortDateTime = &H1A
        MultiMilTimeShortDate = &H1B
        MultiMilShortDateTime = &H1C
        ''' <summary>
        ''' &amp;H1D and &amp;H1E are skipped, so DateOnly is 31 and the 24-hour block resumes at
        ''' Large24 = 32.
        ''' </summary>
        DateOnly = &H1F
        ''' <summary>
        ''' The 24-hour formats run &amp;H20 to &amp;H27, which is 32 to 39.
        ''' </summary>
        Large24 = &H20
        Split24SecDate = &H21
        Medium24 = &H22
        Medium24Sec = &H23
        Multi24TimeLongDate = &H24
        Multi24LongDateTime = &H25
        Multi24TimeShortDate = &H26
        Multi24ShortDateTime = &H27
    End Enum

    Public Enum ClockStyles
        All 'show all possible styles - default to first in group (default value is Split12SecPM?) 
        Standard 'show all standard styles (skip military, etc)
        TwentyFour 'show all 24 hour styles (starts with Medium24Sec)
        Military 'show all military styles (starts with SplitMilSmallSec)
        Other 'formats that 12/24 table will not display
    End Enum

    Public Enum LCDTimeFormats
        AMPM = 0
        Hour24 = 1
    End Enum

    Public Enum LogLevels
        ''' <summary>
        ''' Implicit values 0 to 7 follow the syslog severity order, where a smaller number is more
        ''' severe: Emergency 0, Warning 4, Debug 7.
        ''' </summary>
        Emergency                  'force immediate probable system failure
        Alert                      'action must be taken immediately
        Critical                   'critical Conditions
        [Error]                    'failure(user or system tool) - termed error to avoid VB keyword
        Warning                    'warnings
        Notice                     'normal but significant condition
        Info                       'informational
        Debug                      'debug level messages
    End Enum

    Public Enum LogLevelStyles
        None
        Basic
        Extended
    End Enum

    Public Enum TimeLevels
        None
        Offsets
        NamedZones
        ServerOnly
    End Enum

    Public Enum CacheTypes
        None
        Full 'essentially same as none for single device setup
        Used 'only used codes are saved here
    End Enum

    Public Enum OneWayModes
        ''' <summary>
        ''' None is 0 and ReadOnly, bracketed because it is a keyword, is 7; Unknown sits at 5
        ''' rather than 0.
        ''' </summary>
        None
        Dual
        FixedOW
        FixedTB
        ChannelSpecific
        Unknown
        ReadWrite
        [ReadOnly]
    End Enum

    Public Enum SetupPortTypes
        ''' <summary>
        ''' These values, 0 to 2, differ from the NetPortTypes numbers of the similarly named kinds
        ''' (SetupPort 4, SecSetupPort 5, RouterPort 8).
        ''' </summary>
        Primary
        Secondary
        Router
    End Enum

    'Mode delay options
    Public Enum InputDeactivateModes
        ''' <summary>
        ''' The first four values, 0 to 3, line up with RelayDeactivateModes by name; the fifth,
        ''' SIP, is 4, where the relay enum has ContinueActivation.
        ''' </summary>
        InputOnly 'Watches DTFMSignal for On/Off
        TimeoutOnly 'responds to active status of control input only 
        InputTimeFirst 'check input for off, then timer for coming off
        InputTimeLast    'check timer for off, then input for coming off
        SIP
    End Enum

    'Amped Relay events
    Public Enum RelayClockTypes
        ''' <summary>
        ''' Clock1 is 0 and ClockCustom closes the list at 22. The digits in the names are not the
        ''' values: Clock2 is 2 but Clock23 is 4.
        ''' </summary>
        Clock1
        Clock1Gen
        Clock2
        Clock2Gen
        Clock23
        Clock24
        Clock4K1
        Clock4K2
        Clock9_27m
        Clock13K1
        Clock13K2
        Clock14K1
        Clock14K2
        Clock9_25m24s
        Clock58Min1
        Clock58Min2
        Clock58Min3
        Clock58Min4
        ClockNTR1
        ClockNTR2
        ClockOADP
        ClockRauDig
        ClockCustom
    End Enum

    Public Enum InputConfigs
        ''' <summary>
        ''' Normal to VolumeUpDown count from 0 to 7, and then UserDefined and Unknown are pinned at
        ''' 254 and 255.
        ''' </summary>
        Normal
        NormalEmerg
        NormalEmergVol
        TwoNormal
        ThreeNormal
        FourNormal
        CountdownTimer 'Ver1.037+
        VolumeUpDown
        UserDefined = &HFE
        Unknown = &HFF
        ''' <summary>
        ''' InConfig and BasedOnJP1_Jp2 are aliases of UserDefined (254) and RLYX_Keypad of
        ''' CountdownTimer (6); an alias adds a name but no new value.
        ''' </summary>
        InConfig = UserDefined
        RLYX_Keypad = CountdownTimer
        BasedOnJP1_Jp2 = UserDefined
    End Enum

    Public Enum InputTypes
        ''' <summary>
        ''' Unknown is 0; Countdown is 5 and SysBlocking 11.
        ''' </summary>
        Unknown
        Normal
        Emergency
        VolumeUp
        VolumeDown
        Countdown 'Ver 1.045+
        FunctionKey
        NotUsed
        Analog
        Pwr_Loss
        SpecialFunc
        SysBlocking
    End Enum

    Public Enum InputConfigStyles
        ''' <summary>
        ''' FixedInputs is 0 and None is 3, so a zeroed field means FixedInputs; Module, bracketed
        ''' as a keyword, is 4.
        ''' </summary>
        FixedInputs
        SingleConfig
        MultiConfig 'multiple configurations
        None
        [Module]
        StackedModular
        InputConfigVoipCall2
    End Enum

    Public Enum StartupRevTypes
        RevIsUsed
        RevNotUsed
        RevIsSoftware
    End Enum

    Public Enum VideoParamTypes
        None
        PhoneSystem
        Resolution
        SIPStream
        Profile
        Level
        BitRate
        RateControl
    End Enum

    Public Enum DevCertTypes
        ''' <summary>
        ''' None is 0, SIP is 1 and HTTPS is 2.
        ''' </summary>
        None
        SIP
        HTTPS
    End Enum

    Public Enum ManagedFileTypes
        None
        CACert
        DevCert
    End Enum

    Public Enum UploadFileTypes
        Undefined
        IncompleteMsg
        CustomPageAlert
    End Enum

    Public Enum DevSuperModes
        ''' <summary>
        ''' IPAddress is 0, so an unset mode reads as IPAddress; TimeBased is 6.
        ''' </summary>
        IPAddress
        DialCode
        Monitoring
        Filtering
        LinkUnit
        CodeToChannel
        TimeBased
    End Enum

    Public Enum VlanAppTypes
        ''' <summary>
        ''' Voice starts at 1 and VoiceSignal is 2; 0 names no application type.
        ''' </summary>
        Voice = 1
        VoiceSignal
    End Enum

    Public Enum LED_Modes
        Ignore 'Full screen is displayed on device as-is
        Track 'Returns to last fwd image on cancel (default)
        Historical 'Pulls image from cache for fwd buffer on cancel
    End Enum

    Public Enum AddrPortStyles
        ' Integer + 50 = minimum value needed to trigger a edit box with box name header
        Network = 1 'single audio data address and port
        GroupMulticast 'add fixed sender for multicast group addresses when active
        ScopeItems 'used for scoped items - hides multicast
        Polycom 'Polycom audio data address/port
        Cistera 'Cistera audio data address/port
        SerialProps 'used for serial port tcp settings
        RCAControl
        RCAHidden
        SNMP
        WithMulticast
        Address
        Group
        RcaInfo
        TcpSettings
    End Enum

    Public Enum InputStates
        InputsUsed
        InputsHide
        IgnoreMain
    End Enum

    Public Enum HW_Options
        ''' <summary>
        ''' Flasher starts at 1, so 0 names no option; SynApps is 4.
        ''' </summary>
        Flasher = 1
        Polycom
        Cistera
        SynApps
    End Enum

    Public Enum ScopeTypes
        Unknown
        AudioCtrl
        Setup 'not implemented yet
    End Enum

    Public Enum IntfConfigTypes
        EthernetWiFi
        EthernetOnly
        WiFiOnly
    End Enum

    Public Enum WiFiAuthTypes
        None
        WPA_WPA2_Personal
    End Enum

    Public Enum SIPLevels
        ''' <summary>
        ''' The levels count in list order, from None at 0 to Master at 6.
        ''' </summary>
        None
        Basic
        Advanced
        Connect
        Full
        SIPPlus
        Master
    End Enum

    Public Enum SIPTransports
        'TCP/UDP in -> UDP Out - Termed UDP in comp for older versions
        TcpUdpInUdpOut
        'supports only UDP on in and out
        UdpInUdpOut
        ''' <summary>
        ''' The two commented members above take 0 and 1, so TcpUdpInTcpOut is 2, TlsInTlsOut 3 and
        ''' Unknown 4; an unset field therefore reads as TcpUdpInUdpOut, not Unknown.
        ''' </summary>
        TcpUdpInTcpOut
        TlsInTlsOut
        Unknown
    End Enum

    Public Enum CountdownVerbosity
        None 'default - only number displayed
        Medium 'also display Day/Night mode
        Full 'Medium + full screen message when command issued
    End Enum

    Public Enum SMProtocols
        Http
        Https
    End Enum

    Public Enum DeviceTypes
        ''' <summary>
        ''' DevPage is 0 and DevSiteManager 58; every value follows from position, for example
        ''' DevSign is 28.
        ''' </summary>
        DevPage
        DevStation
        DevTrunk
        DevOWSpkr
        DevTBSpkr
        DevTieLine
        DevIOUnit
        DevFeatureServer
        DevPagingServer
        DevAppServer
        DevDistrict
        DevSoftPage
        DevGeneric
        DevNortelStn
        DevNortelTrunk
        DevCisco
        DevDigitalClock
        DevAnalogClock
        DevSpkrPlus
        DevVCSHybrid
        DevTBGateway
        DevVEM
        DevAppServerPro
        DevRouter
        DevELaunch
        DevRGM
        DevAEM
        DevPhoneServer
        DevSign
        DevClockCtrl
        DevPageIC
        DevSpkrPlusIC
        DevMailServer
        DevOWSpkrPlus
        DevOWSpkrPlusIC
        DevEmergTower
        DevVCSAdmin
        DevPageAmped
        DevSignIC
        DevSignSpkr
        DevSignSpkrIC
        DevVideoDoor
        DevVCSExpand
        DevCCServer
        DevSerialGW
        DevStrobe
        DevStnPgCtl
        DevVAlert
        DevEmergTowerIC
        DevIPConsole
        DevSipCtl
        DevRCA
        DevTLI
        DevDualSignSpkr
        DevClockGW
        DevIPHeadend
        DevOWSignSpkr
        DevOWDualSignSpkr
        DevSiteManager
    End Enum

    Public Enum EncryptRecTypes
        Active
        Edit
        File
        EncryptVoip
        CommServer
        DynamicBoot
        InputPasswords
    End Enum

    Public Enum PotsPriorities
        ''' <summary>
        ''' Steps here are 15 (20, 35, 50) against 10 in Priorities, so as integers
        ''' PotsPriorities.Low equals Priorities.Medium at 20 and PotsPriorities.High equals
        ''' Priorities.Absolute at 50.
        ''' </summary>
        Low = 20
        Medium = 35
        High = 50
    End Enum

    Public Enum Priorities
        ''' <summary>
        ''' The numbers rise by 10 with the names, from Low at 10 to Absolute at 50, with Emergency
        ''' at 40.
        ''' </summary>
        Low = 10
        Medium = 20
        High = 30
        Emergency = 40
        Absolute = 50
    End Enum

    Public Enum PropTypes
        None
        Hybrid
        Admin
        RCA
        UPI
        ClockGW
        LongAuxiliaryTones
        DACU2
    End Enum

    Public Enum SIPAddressType
        Identity
        TrunkExt
    End Enum

    Public Enum SerialFlowControl
        ''' <summary>
        ''' None is 0 here and in SerialParity, so a zeroed setting means no flow control and no
        ''' parity.
        ''' </summary>
        None
        XOnXOff
        Hardware
    End Enum

    Public Enum SerialParity
        None
        Odd
        Even
    End Enum

    Public Enum SubnetSortTypes
        None
        NetAddress
        Description
    End Enum

    Public Enum SupervisionTypes
        ''' <summary>
        ''' Channel starts at 1, leaving 0 unnamed; GroundFault is 3.
        ''' </summary>
        Channel = 1
        Input
        GroundFault
    End Enum

    ''' <summary>
    ''' As a Structure this is a value type: assigning it or passing it ByVal copies every field, so
    ''' changes to a copy do not reach the original. Until set, the strings are Nothing, the flags
    ''' are False and AltSSHPort is 0.
    ''' </summary>
    Public Structure COMM_SETTINGS
        Public TempDir As String
        Public StorageDir As String
        Public VariableDir As String
        Public InformaCastDir As String
        Public BinDir As String
        Public EtcDir As String
        Public UserName As String
        Public Passwd As String
        Public SecureOnly As Boolean
        Public SecureFTP As Boolean
        Public UseTcpFTP As Boolean
        Public EncryptPasswd As Boolean
        Public AltSSHPort As Integer
        Public ResetOverride As String
        Public RequireSync As Boolean
        Public ForceCleanup As Boolean
        Public ForceTarTime As Boolean
    End Structure

    Public Enum LanSecurityModes
        ''' <summary>
        ''' PacketOnly is the only member and is 0, the default of any unset field.
        ''' </summary>
        PacketOnly
    End Enum
End Module
