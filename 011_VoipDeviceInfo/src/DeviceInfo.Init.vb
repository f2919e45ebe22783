Option Explicit On
Option Strict On
Option Infer On

Partial Public Class DeviceInfo

  'class to gather known info about devices into one central location.
  'call the InitDeviceInfo method first.

  Public Function InitDeviceInfo() As Boolean
    ' Fills m_Info with one DeviceFeatures per DeviceTypes value and m_VolumeExclude with the
    ' types excluded from global volumes. Returns True only when every value matched a case, every
    ' card-info load succeeded and nothing threw. On False, m_Info may still hold entries.
    Dim sList As List(Of Integer)
    ' Holds the boxed DeviceTypes values from Enum.GetValues. The loop reads them by index through
    ' GetValue, so the order of m_Info entries follows this array.
    Dim DevArray As Array
    Dim I As Integer
    ' Scratch text for the "low,high" range strings passed to KnownSet.Add as SIP_NightRingOffset
    ' and the VolOffset_ keys. It is assigned just before each use, so a value left from an
    ' earlier type never reaches a later Add.
    Dim sTmp As String
    ' Receives the EnumSupport conversion results for Sign_Language, Sign_ClockFormat and
    ' Sign_ClockColor. Each use assigns it before the blank test, so text from one type cannot be
    ' added to the next type's KnownSet.
    Dim sTmp2 As String
    ' The value the normal exit returns. The Catch returns False directly and never reads it.
    Dim Ok As Boolean
    ' The current type as a plain Integer. It is the m_Info key and the Select Case subject, and
    ' it is cast back with CType to DeviceEnums.DeviceTypes wherever a helper needs the enum type.
    Dim DevType As Integer
    ' Every matching Case sets this True. Only a True value lets the type's DevFeats reach m_Info
    ' and m_VolumeExclude.
    Dim TypeKnown As Boolean
    ' The four Add flags hold back shared groups of KnownSet keys until after the Select, so each
    ' group is written in one place rather than in every case. This one is set for DevSpkrPlus,
    ' DevSpkrPlusIC, DevSignSpkr, DevSignSpkrIC, DevDualSignSpkr and DevIPConsole, and only those
    ' six get the VolOffset_ keys.
    Dim AddVolOffsets As Boolean
    ' Set for DevPage, DevStation, DevSpkrPlus, DevSpkrPlusIC, both clock types, DevRouter,
    ' DevSign, DevSignIC, all five sign speaker types, DevStnPgCtl and DevSipCtl. Each of these
    ' receives the six NTP and syslog keys after the Select.
    Dim AddNtpOverride As Boolean
    ' Only the DevSign/DevSignIC case and the sign speaker case set this flag, and both set it
    ' together with AddClockFormat. The two clock keys therefore always come as a pair.
    Dim AddClockColor As Boolean
    Dim AddClockFormat As Boolean

    ' The Try covers the helper calls as well: GetStndInputFunctions, InitCardInfo,
    ' GetCommSettings, the EnumSupport conversions and every KnownSet.Add. An exception from any
    ' of them stops the loop at the type being built.
    Try
      ' Ok only ever goes from True to False. One unknown type or a failed card-info load makes
      ' the result False while all other types are still catalogued.
      Ok = True
      ' Both collections are replaced on every call, so a second call rebuilds the catalogue from
      ' scratch. Anyone still holding the previous dictionary object keeps the old data.
      m_Info = New Dictionary(Of Integer, DeviceFeatures)
      ' Filled in step with m_Info, and only after a successful m_Info.Add. Every value in this
      ' list is therefore also a key of m_Info.
      m_VolumeExclude = New List(Of Integer)
      ' Enum.GetValues returns the members sorted by their underlying values, so entries are built
      ' in that order and not in the order of the Case lists below.
      DevArray = [Enum].GetValues(GetType(DeviceEnums.DeviceTypes))
      ' With no enum members, the collections are left empty (not Nothing) and the call returns
      ' False.
      If DevArray.Length = 0 Then
        Return False
      End If
      'loop thru all types, set values based on type.
      For I = 0 To DevArray.Length - 1
        ' Declared inside the loop and given a new object at the top of each pass, so no two
        ' m_Info entries share a DeviceFeatures instance.
        Dim DevFeats As DeviceFeatures

        ' These flags are declared outside the loop, so they must be cleared for each type.
        ' Without this, a flag set for one type would carry into every later one.
        TypeKnown = False
        AddVolOffsets = False
        AddNtpOverride = False
        AddClockColor = False
        AddClockFormat = False

        ' CInt turns the boxed enum value into its underlying integer. m_Info is keyed on that
        ' integer, not on the member name.
        DevType = CInt(DevArray.GetValue(I))
        ' The new object starts from the DeviceFeatures constructor defaults. A property that a
        ' case leaves alone keeps that default, so each case lists only what differs for its
        ' types.
        DevFeats = New DeviceFeatures
        ' Stored on the object so that code holding only a DeviceFeatures can tell which type it
        ' describes. The value matches the object's key in m_Info.
        DevFeats.DevType = DevType

        ' VB runs only the first Case whose list contains DevType, so a member named in two lists
        ' would get only the earlier case's settings. Each member is named in exactly one list
        ' here.
        Select Case DevType
          ' The three page types share every setting down to the If below. The If then adds
          ' DevPage's large KnownSet, DevPageIC's IC features, or DevPageAmped's aux limits and
          ' LED control.
          Case DeviceEnums.DeviceTypes.DevPage, DeviceEnums.DeviceTypes.DevPageIC, DeviceEnums.DeviceTypes.DevPageAmped
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasChannelVOX = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            ' The cases set InputFuncDefault to 0, 3 or 255. Types whose case does not set it keep
            ' the constructor value.
            DevFeats.InputFuncDefault = 0
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Used
            ' UseVolumeOffsets does not depend on AddVolOffsets. The page types set this flag but
            ' never AddVolOffsets, so the block after the Select gives them no VolOffset_ keys.
            DevFeats.UseVolumeOffsets = True
            ' The feature-version objects are set in three ways in this method: SetVersion with
            ' two or three numbers, SetAllVersion, and SetNoVersion. The later FeaturePossible
            ' tests on IC_Main, InputPushToPage, SIPSettings and FullAddrStyle read what these
            ' calls leave behind.
            DevFeats.ChannelAuxInput.SetVersion(2, 17)
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetVersion(2, 15)
            DevFeats.ChannelPreAnnounce.SetVersion(2, 13)
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetVersion(2, 15)
            DevFeats.RealTimeVolume.SetVersion(2, 15)
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.ScopeDefs.SetVersion(3, 20)
            DevFeats.SIPAutoDest.SetVersion(2, 0)
            DevFeats.SIPBackups.SetVersion(2, 20)
            DevFeats.SIPBusyVals.SetVersion(3, 20)
            DevFeats.SIPCallerID.SetVersion(2, 0)
            DevFeats.SIPCtrlTimers.SetVersion(2, 20)
            DevFeats.SIPEngConvert.SetVersion(3, 0)
            DevFeats.SIPExternIP.SetVersion(2, 0)
            DevFeats.SIPOptTimers.SetVersion(3, 20)
            DevFeats.SIPRegVals.SetVersion(2, 13)
            DevFeats.SIPSettings.SetVersion(2, 0)
            DevFeats.StunServer.SetVersion(2, 13)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            DevFeats.VersionInfo.SetVersion(3, 0)
            ' Only DevPage gets the NTP keys here. DevPageIC and DevPageAmped share the settings above
            ' but not AddNtpOverride.
            If DevType = DeviceEnums.DeviceTypes.DevPage Then
              AddNtpOverride = True
              ' DevPage and DevPageAmped both get Cistera at 3.20. DevPageIC does not, and it is
              ' the only page type with RelayFailThreshold besides DevPage.
              DevFeats.Cistera.SetVersion(3, 20)
              DevFeats.RelayFailThreshold.SetVersion(3, 19)
              ' Most groups' _Main keys are added with a second argument of 1, as DevSuper_Main is
              ' here, while their sub-keys are added with none. RelaySched_Main under DevClockGW
              ' is the one _Main key added without it.
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.DevSuper_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.DevSuper_IPMode)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.DevSuper_CodeMode)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_SuperRelayDelay)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FollowDTMF)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TLSTransport)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_SRTP)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_ValidityDelay)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_IgnoreBoot)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
            ElseIf DevType = DeviceEnums.DeviceTypes.DevPageIC Then
              ' A version on IC_Main is what starts the IC_ key block after the Select. The shared
              ' page settings above give this type SIPSettings and a Basic SIPLevel, and the
              ' IC_SIPSupport test in that block reads both.
              DevFeats.IC_Main.SetAllVersion()
              DevFeats.RelayFailThreshold.SetVersion(3, 19)
              DevFeats.WebStatus.SetVersion(3, 17)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Polycom_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_SuperRelayDelay)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            ElseIf DevType = DeviceEnums.DeviceTypes.DevPageAmped Then
              ' ChannelAuxLimits and LedCtrl are set for DevPageAmped and for no other type in
              ' this method.
              DevFeats.ChannelAuxLimits = True
              DevFeats.Cistera.SetVersion(3, 20)
              DevFeats.LedCtrl.SetAllVersion()
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Polycom_Main, 1)
            End If

          ' DevStation uses the 3.18 versions for most SIP features and a Full static cache. It
          ' gets its NTP keys through AddNtpOverride and lands in m_VolumeExclude through
          ' ExcludeFromGlobalVolumes.
          Case DeviceEnums.DeviceTypes.DevStation
            TypeKnown = True
            AddNtpOverride = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.AutoDestItem = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromGlobalVolumes = True
            ' ShowWhenMembers is set only for DevStation and DevTrunk. Every other type keeps the
            ' constructor value of GlobalMemState.
            DevFeats.GlobalMemState = DeviceEnums.GlobalMemStates.ShowWhenMembers
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.ChannelFwdNoAnswer.SetAllVersion()
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetVersion(2, 15)
            ' One of several three-number SetVersion calls. The others cover the trunk DTMF
            ' features, IC_Manual, FlashGroups, PasswdMsg and StrobeAdvanced.
            DevFeats.ChannelSecAutoDest.SetVersion(3, 17, 53)
            DevFeats.CodeTranslation.SetAllVersion()
            DevFeats.GroupMembers.SetVersion(2, 19)
            DevFeats.GroupMulticast.SetVersion(2, 15)
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.ScopeDefs.SetVersion(3, 20)
            ' SecureDest_Legacy and SecureSource_Legacy are set, both at 4.0, only for DevStation
            ' and DevTrunk. The Secure_ KnownSet keys are added only under DevSipCtl.
            DevFeats.SecureDest_Legacy.SetVersion(4, 0)
            DevFeats.SecureSource_Legacy.SetVersion(4, 0)
            DevFeats.SIPAutoDest.SetVersion(3, 18)
            DevFeats.SIPBackups.SetVersion(3, 18)
            DevFeats.SIPBusyVals.SetVersion(3, 20)
            DevFeats.SIPCallerID.SetVersion(3, 18)
            DevFeats.SIPCtrlTimers.SetVersion(3, 18)
            DevFeats.SIPEngConvert.SetVersion(3, 18)
            DevFeats.SIPExternIP.SetVersion(3, 18)
            DevFeats.SIPOptTimers.SetVersion(3, 20)
            DevFeats.SIPRegVals.SetVersion(3, 18)
            DevFeats.SIPSettings.SetVersion(3, 18)
            DevFeats.StunServer.SetVersion(3, 18)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            DevFeats.VersionInfo.SetVersion(3, 0)
            ' DevStation and DevSipCtl share the GB_NoFwdTimeout, GB_DisableCallQueue,
            ' GB_RelayPriority, GB_IGMPKeepAlive, SNMP_Main, CallStatus and SIP_RingTimeout keys.
            ' A change to one list probably needs checking against the other.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NoFwdTimeout)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DisableCallQueue)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_RelayPriority)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.CallStatus_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.CallStatus_EndPoint)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_RingTimeout)

          ' DevTrunk matches DevStation on most flags but sets no AddNtpOverride, so it gets no
          ' NTP keys. ForceGroupAutoDTMF, HasCIDRinging, ChannelAutoDTMF, ChannelLongDTMF and
          ' ChannelTimers are set for no other type.
          Case DeviceEnums.DeviceTypes.DevTrunk
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromGlobalVolumes = True
            DevFeats.ForceGroupAutoDTMF = True
            DevFeats.GlobalMemState = DeviceEnums.GlobalMemStates.ShowWhenMembers
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasCIDRinging = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.ChannelAutoDTMF.SetVersion(3, 19, 15)
            DevFeats.ChannelLongDTMF.SetVersion(3, 19, 23)
            DevFeats.ChannelFwdNoAnswer.SetAllVersion()
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetVersion(2, 15)
            DevFeats.ChannelTimers.SetVersion(2, 20)
            DevFeats.CodeTranslation.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetVersion(2, 15)
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.ScopeDefs.SetVersion(3, 20)
            DevFeats.SecureDest_Legacy.SetVersion(4, 0)
            DevFeats.SecureSource_Legacy.SetVersion(4, 0)
            DevFeats.SIPAutoDest.SetVersion(2, 20)
            DevFeats.SIPBackups.SetVersion(2, 20)
            DevFeats.SIPBusyVals.SetVersion(3, 20)
            DevFeats.SIPCallerID.SetVersion(2, 20)
            DevFeats.SIPCtrlTimers.SetVersion(2, 20)
            DevFeats.SIPEngConvert.SetVersion(3, 0)
            DevFeats.SIPExternIP.SetVersion(2, 20)
            DevFeats.SIPOptTimers.SetVersion(3, 20)
            DevFeats.SIPRegVals.SetVersion(2, 20)
            DevFeats.SIPSettings.SetVersion(2, 20)
            DevFeats.StunServer.SetVersion(2, 20)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            DevFeats.VersionInfo.SetVersion(3, 0)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_AutoDTMF)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DTMFTone)

          ' The three one-way speaker types set neither StaticCacheType nor HasChannelCID, so both
          ' keep their constructor defaults. Of the channel volumes, only ChannelXmtVol is given a
          ' version.
          Case DeviceEnums.DeviceTypes.DevOWSpkr, DeviceEnums.DeviceTypes.DevOWSpkrPlus, DeviceEnums.DeviceTypes.DevOWSpkrPlusIC
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            ' 255 is also used by DevStrobe. The other cases that set InputFuncDefault use 0 or 3.
            DevFeats.InputFuncDefault = 255
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            ' Like the page types, these set UseVolumeOffsets without AddVolOffsets, so they get
            ' no VolOffset_ keys.
            DevFeats.UseVolumeOffsets = True
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetVersion(2, 15)
            DevFeats.ChannelPreAnnounce.SetVersion(2, 13)
            DevFeats.Fmt24Hour.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetVersion(2, 15)
            DevFeats.RealTimeVolume.SetVersion(2, 15)
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.SIPBackups.SetVersion(2, 20)
            DevFeats.SIPCallerID.SetVersion(2, 0)
            DevFeats.SIPCtrlTimers.SetVersion(2, 20)
            DevFeats.SIPExternIP.SetVersion(2, 0)
            DevFeats.SIPRegVals.SetVersion(2, 13)
            DevFeats.SIPSettings.SetVersion(2, 0)
            DevFeats.StunServer.SetVersion(2, 13)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            ' DevOWSpkr stays on the 2.x settings, with SIPAutoDest and aux input. The Else gives
            ' both Plus types the 3.x SIP values, input config, version info and Polycom_Main.
            If DevType = DeviceEnums.DeviceTypes.DevOWSpkr Then
              DevFeats.SIPAutoDest.SetVersion(2, 0)
              DevFeats.ChannelAuxInput.SetVersion(2, 17)
            Else
              'DevOWSpkrPlus, DevOWSpkrPlusIC
              DevFeats.DefaultPrivacyTone = False
              ' Audio flash style is shared with DevSpkrPlus and DevSpkrPlusIC. The sign case uses
              ' Text and the sign speakers use Both.
              DevFeats.FlashStyle = DeviceEnums.FlashStyles.Audio
              DevFeats.OneWayMode = DeviceEnums.OneWayModes.FixedOW
              DevFeats.ScopeDefs.SetVersion(3, 20)
              DevFeats.SIPBusyVals.SetVersion(3, 20)
              DevFeats.SIPEngConvert.SetVersion(3, 0)
              DevFeats.SIPOptTimers.SetVersion(3, 20)
              DevFeats.UseInputConfig.SetAllVersion()
              DevFeats.VersionInfo.SetAllVersion()
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Polycom_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_AudioStatus)
              ' The IC variant gets IC_Main, and IC_Manual at 3.20.5, which leads to the IC_ keys
              ' after the Select. The other Plus type gets Cistera, FlashGroups and the SynApps
              ' keys instead.
              If DevType = DeviceEnums.DeviceTypes.DevOWSpkrPlusIC Then
                DevFeats.IC_Main.SetAllVersion()
                DevFeats.IC_Manual.SetVersion(3, 20, 5)
                DevFeats.WebStatus.SetVersion(3, 17)
              Else
                DevFeats.Cistera.SetVersion(3, 20)
                DevFeats.FlashGroups.SetVersion(3, 20, 4)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Input)
              End If
            End If

          ' Six types share this case. The DevTBSpkr test splits off one type first. The ElseIf
          ' chain and the DevSpkrPlus/DevSpkrPlusIC test then set the other five apart.
          Case DeviceEnums.DeviceTypes.DevTBSpkr, DeviceEnums.DeviceTypes.DevSpkrPlus, DeviceEnums.DeviceTypes.DevSpkrPlusIC, DeviceEnums.DeviceTypes.DevEmergTower, DeviceEnums.DeviceTypes.DevVideoDoor, DeviceEnums.DeviceTypes.DevEmergTowerIC
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasChannelPrivacyTone = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            ' 3 is also the default for DevTBGateway, the VCS hybrid types and the sign speakers.
            DevFeats.InputFuncDefault = 3
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Used
            DevFeats.UseVolumeOffsets = True
            DevFeats.ChannelIncompleteMsg.SetVersion(2, 15)
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetVersion(2, 15)
            DevFeats.ChannelPreAnnounce.SetVersion(2, 13)
            DevFeats.ChannelRingbackTone.SetVersion(2, 15)
            ' DoorTime and DoorTimeExt are given versions only in this case, DevTBGateway, the
            ' sign speaker case and DevIPConsole.
            DevFeats.DoorTime.SetVersion(2, 10)
            DevFeats.DoorTimeExt.SetVersion(2, 15)
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetVersion(2, 15)
            DevFeats.RealTimeVolume.SetVersion(2, 15)
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.SIPBackups.SetVersion(2, 20)
            DevFeats.SIPCallerID.SetVersion(2, 0)
            DevFeats.SIPCtrlTimers.SetVersion(2, 20)
            DevFeats.SIPExternIP.SetVersion(2, 0)
            DevFeats.SIPRegVals.SetVersion(2, 13)
            DevFeats.SIPSettings.SetVersion(2, 0)
            DevFeats.StunServer.SetVersion(2, 13)
            DevFeats.TalkbackVals.SetVersion(2, 10)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            ' GetStndInputFunctions receives KnownSet before this case adds anything to it, so the
            ' additions further down don't affect the list. The InputPushToPage version set here
            ' is what the GB_OverrideOrigPage check below tests, so this step must stay ahead of
            ' it.
            sList = GetStndInputFunctions(CType(DevType, DeviceEnums.DeviceTypes), DeviceEnums.InputTypes.Normal, DevFeats.KnownSet)
            ' Contains compares the list's integers with the PushToPage enum constant. The result
            ' depends only on what GetStndInputFunctions returned for this type and its KnownSet
            ' at that moment.
            If sList.Contains(DeviceEnums.InputFuncsStnd.PushToPage) Then
              DevFeats.InputPushToPage.SetVersion(2, 19)
            End If

            ' DevTBSpkr keeps the older 2.x SIP settings. Every other type in this Case list takes
            ' the Else branch, so a type added to the list gets the shared 3.x settings and
            ' Polycom_Main. It also gets FixedTB unless it is named in the DevSpkrPlus/DevSpkrPlusIC test
            ' below.
            If DevType = DeviceEnums.DeviceTypes.DevTBSpkr Then
              ' DevTBSpkr is the only type with ForceDoorUnlock and RelayCtl. It shares
              ' SplitDoorUnlock and SIPSecAutoDest with DevTBGateway, and its SIPRelayTone is 2.24
              ' where the other door types use 3.18.
              DevFeats.HasChannelAutoDest = True
              DevFeats.ForceDoorUnlock = True
              DevFeats.SplitDoorUnlock = True
              DevFeats.ChannelAuxInput.SetVersion(2, 17)
              DevFeats.ChannelSecAutoDest.SetVersion(2, 14)
              DevFeats.Fmt24Hour.SetAllVersion()
              DevFeats.RelayCtl.SetVersion(2, 20)
              DevFeats.SIPAutoDest.SetVersion(2, 0)
              DevFeats.SIPRelayTone.SetVersion(2, 24)
              DevFeats.SIPSecAutoDest.SetVersion(2, 20)
            Else
              ' No other type sets RelayCtlReset, and RelayFuncDefault is 1 only here. The VCS
              ' types and DevClockGW set RelayFuncDefault to 0.
              DevFeats.RelayCtlReset = True
              DevFeats.RelayFuncDefault = 1
              DevFeats.ScopeDefs.SetVersion(3, 20)
              DevFeats.SIPBusyVals.SetVersion(3, 20)
              DevFeats.SIPEngConvert.SetVersion(3, 0)
              DevFeats.SIPOptTimers.SetVersion(3, 20)
              DevFeats.SIPRelayTone.SetVersion(3, 18)
              DevFeats.UseInputConfig.SetAllVersion()
              DevFeats.VersionInfo.SetAllVersion()
              ' All five non-TB types of this case get Polycom_Main here, before their
              ' type-specific keys.
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Polycom_Main, 1)
              ' GB_OverrideOrigPage is added only when the sList check above gave InputPushToPage
              ' a version.
              If DevFeats.InputPushToPage.FeaturePossible Then
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_OverrideOrigPage)
              End If
              If DevType = DeviceEnums.DeviceTypes.DevSpkrPlus Then
                DevFeats.Cistera.SetVersion(3, 20)
                DevFeats.FlashGroups.SetVersion(3, 20, 4)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_CallAnswerInput)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_DND)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_SiteManager)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Input)
              ElseIf DevType = DeviceEnums.DeviceTypes.DevSpkrPlusIC Then
                DevFeats.IC_Main.SetAllVersion()
                DevFeats.IC_Manual.SetVersion(3, 20, 5)
                DevFeats.WebStatus.SetVersion(3, 17)
              ElseIf DevType = DeviceEnums.DeviceTypes.DevEmergTower Then
                ' DevEmergTower gets the SynApps keys, like DevSpkrPlus, but no Cistera, no
                ' FlashGroups and none of the call-answer input keys.
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Input)
              ElseIf DevType = DeviceEnums.DeviceTypes.DevEmergTowerIC Then
                DevFeats.IC_Main.SetAllVersion()
                DevFeats.IC_Manual.SetAllVersion()
                DevFeats.WebStatus.SetVersion(3, 17)
              ElseIf DevType = DeviceEnums.DeviceTypes.DevVideoDoor Then
                ' HasVideo is set for DevVideoDoor and for no other type.
                DevFeats.HasVideo = True
              End If

              ' Only DevSpkrPlus and DevSpkrPlusIC get volume offsets, the NTP keys and Dual one-way mode.
              ' DevEmergTower, DevVideoDoor and DevEmergTowerIC fall through to FixedTB.
              If DevType = DeviceEnums.DeviceTypes.DevSpkrPlus Or DevType = DeviceEnums.DeviceTypes.DevSpkrPlusIC Then
                ' Both flags are set only here within this case. DevSpkrPlus and DevSpkrPlusIC are
                ' therefore the only door-case types that reach the VolOffset_ block and the NTP
                ' block.
                AddVolOffsets = True
                AddNtpOverride = True
                DevFeats.FlashStyle = DeviceEnums.FlashStyles.Audio
                DevFeats.Fmt24Hour.SetAllVersion()
                DevFeats.OneWayGlobal = True
                DevFeats.OneWayMode = DeviceEnums.OneWayModes.Dual
                DevFeats.OneWayFlag.SetVersion(3, 17)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_VolumeUpDown)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_SIPFwdRequest)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_ValidityDelay)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_IgnoreBoot)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.InputSuper_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.LineSuper_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.LineSuper_Self)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TLSTransport)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_SRTP)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FlashOnCalls)
                ' KNOWN_RING_TONES is also passed for GB_RingTones under DevIPConsole and for
                ' SIP_NightRingTone under DevStnPgCtl, so changing it affects all three uses.
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_RingTones, KNOWN_RING_TONES)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_VoxRelay)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_AudioStatus)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_StealthMode)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DialCodeGroup)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_LockdownInput)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_RelayPriority)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
                DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
              Else
                ' FixedTB is also the mode set for DevIPConsole.
                DevFeats.OneWayMode = DeviceEnums.OneWayModes.FixedTB
              End If
            End If

          ' DevTieLine sets no ClockInfo, SIPLevel or KnownSet keys. It is the only type given a
          ' ChannelsWithAutoDest list, holding channels 0 and 1.
          Case DeviceEnums.DeviceTypes.DevTieLine
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasSyslog = True
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            ' A new list is made for this type, so no other type shares this ChannelsWithAutoDest
            ' instance.
            Dim tmpClist As New List(Of Integer)
            tmpClist.Add(0)
            tmpClist.Add(1)
            DevFeats.ChannelsWithAutoDest = tmpClist

          Case DeviceEnums.DeviceTypes.DevIOUnit
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            ' ALT_BIN_DIR is also assigned for the VCS hybrid types, DevVCSAdmin and DevClockGW.
            ' Every other type keeps the constructor value of AltBinDir.
            DevFeats.AltBinDir = ALT_BIN_DIR
            ' IPOnly is also set for the VCS hybrid types, DevVCSAdmin and DevRCA. The
            ' FullAddrStyle fill-in after the Select tests this field.
            DevFeats.BaseAddrStyle = DeviceEnums.AddrStyles.IPOnly
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            ' DefaultCallTimer and DefaultIdleTimeout are set for no other type.
            DevFeats.DefaultCallTimer = 600
            DevFeats.DefaultIdleTimeout = 5
            DevFeats.ExcludeFromGlobalVolumes = True 'no vols at all.
            DevFeats.HasControlGroups = True
            DevFeats.HasSyslog = True
            DevFeats.LimitCtrlGroups = True
            DevFeats.ShellEnabled = True
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            ' SIPOutputOnly, Use848Values and LimitCtrlGroups are specific to DevIOUnit in this
            ' method.
            DevFeats.SIPOutputOnly = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Used
            DevFeats.Use848Values = True
            ' With a FullAddrStyle version set in the case, the fill-in after the Select, which
            ' acts only when no version exists, keeps this 3.5 value.
            DevFeats.FullAddrStyle.SetVersion(3, 5)
            DevFeats.PasswdMsg.SetVersion(3, 0, 4)
            DevFeats.ResetMsgAllowed.SetVersion(3, 0)
            DevFeats.SIPBackups.SetVersion(3, 5)
            DevFeats.SIPBusyVals.SetVersion(3, 5)
            DevFeats.SIPCallerID.SetVersion(3, 5)
            DevFeats.SIPControl.SetVersion(3, 5)
            DevFeats.SIPCtrlTimers.SetVersion(3, 5)
            DevFeats.SIPExternIP.SetVersion(3, 5)
            DevFeats.SIPOptTimers.SetVersion(3, 5)
            DevFeats.SIPModeTrunk.SetVersion(3, 5)
            DevFeats.SIPRegVals.SetVersion(3, 5)
            DevFeats.SIPSettings.SetVersion(3, 5)
            DevFeats.StunServer.SetVersion(3, 5)
            DevFeats.UseDebugPorts.SetVersion(3, 0)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_ValidityDelay)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_BootDelay)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkMode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkDialCode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.VPH_Main, 1)

          ' DevFeatureServer adds no KnownSet keys and sets none of the Add flags. It also leaves
          ' AllowProgramFirmware, CanBeSupervised and ClockInfo unset.
          Case DeviceEnums.DeviceTypes.DevFeatureServer
            'just the webapp / emulator...no files here
            TypeKnown = True
            DevFeats.AllowWebConfig = True
            ' DeviceVisible is set False here, for DevVEM, DevRGM and DevAEM, and for DevVAlert,
            ' and for no other type.
            DevFeats.DeviceVisible = False
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresFeatFile = True
            DevFeats.ResetACKRequired = True
            ' RevNotUsed is shared with DevSoftPage and DevRCA. The server-software cases use
            ' RevIsSoftware.
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevNotUsed
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()

          ' DevPagingServer is the only type at SIPLevel Advanced and the only one with InputsHide
          ' or SIPAddressItem. It also shares SIP_MultiCall with DevStnPgCtl and DevSipCtl.
          Case DeviceEnums.DeviceTypes.DevPagingServer
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            DevFeats.InputFuncDefault = 0
            DevFeats.InputState = DeviceEnums.InputStates.InputsHide
            DevFeats.SIPAddressItem = True
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Advanced
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Used
            DevFeats.UseVolumeOffsets = True
            DevFeats.Cistera.SetVersion(3, 20)
            DevFeats.ChannelAuxInput.SetVersion(2, 17)
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetVersion(2, 15)
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetVersion(2, 15)
            DevFeats.RealTimeVolume.SetVersion(2, 15)
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.ScopeDefs.SetVersion(3, 20)
            DevFeats.SIPBackups.SetVersion(2, 20)
            DevFeats.SIPBusyVals.SetVersion(3, 20)
            DevFeats.SIPCtrlTimers.SetVersion(2, 20)
            DevFeats.SIPEngConvert.SetVersion(3, 0)
            DevFeats.SIPExternIP.SetVersion(2, 0)
            ' SIPModeTrunk is also given to DevIOUnit at 3.5 and to DevSipCtl for all versions.
            DevFeats.SIPModeTrunk.SetVersion(2, 15)
            DevFeats.SIPOptTimers.SetVersion(3, 20)
            DevFeats.SIPRegVals.SetVersion(2, 13)
            DevFeats.SIPSettings.SetVersion(2, 0)
            DevFeats.StunServer.SetVersion(2, 13)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            DevFeats.VersionInfo.SetVersion(3, 0)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_MultiCall)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FollowDTMF)

          ' Five server-software types share this block, and the If at the end separates
          ' AllowChannelSizeMax and a few keys. DialCodesRequired, UseSchedInfo, BoxList,
          ' CodeList, GroupMemList and ServerInputs are set in no other case.
          Case DeviceEnums.DeviceTypes.DevAppServer, DeviceEnums.DeviceTypes.DevCisco, DeviceEnums.DeviceTypes.DevAppServerPro, DeviceEnums.DeviceTypes.DevClockCtrl, DeviceEnums.DeviceTypes.DevSiteManager
            TypeKnown = True
            DevFeats.AllowWebConfig = True
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.DialCodesRequired = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasControlGroups = True
            DevFeats.HasCpuInfo = True
            DevFeats.HasFailover = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.Extended
            DevFeats.ResetACKRequired = True
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevIsSoftware
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.UseSchedInfo = True
            DevFeats.AllowChannelSizeExt.SetVersion(2, 3)
            DevFeats.BoxList.SetVersion(1, 2)
            DevFeats.CodeList.SetAllVersion()
            DevFeats.GroupMemList.SetVersion(1, 2)
            ' GroupMulticast is 1.8 here and for DevDistrict/DevPhoneServer, while the hardware
            ' types use 2.x, 2.0 or all versions.
            DevFeats.GroupMulticast.SetVersion(1, 8)
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.ServerInputs.SetAllVersion()
            DevFeats.SeparateHost.SetVersion(1, 15)
            DevFeats.StoresLastUpdate.SetVersion(1, 24)
            DevFeats.UseAltSSHPort.SetVersion(3, 1)
            DevFeats.UseDebugPorts.SetVersion(3, 0)
            ' Every member of this case gets an AllowChannelSizeMax setting: 4.9 for DevSiteManager, DevAppServerPro
            ' and DevClockCtrl, and explicitly none for DevAppServer and DevCisco.
            If DevType = DeviceEnums.DeviceTypes.DevSiteManager OrElse DevType = DeviceEnums.DeviceTypes.DevAppServerPro Then
              DevFeats.AllowChannelSizeMax.SetVersion(4, 9)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_LockdownList)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_ExtSuperList)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            ElseIf DevType = DeviceEnums.DeviceTypes.DevClockCtrl Then
              DevFeats.AllowChannelSizeMax.SetVersion(4, 9)
            ElseIf DevType = DeviceEnums.DeviceTypes.DevAppServer OrElse DevType = DeviceEnums.DeviceTypes.DevCisco Then
              ' DevAppServer and DevCisco ignore the feature file, like DevFeatureServer,
              ' DevDistrict, DevSoftPage and the VEM/RGM/AEM types.
              DevFeats.IgnoresFeatFile = True
              DevFeats.AllowChannelSizeMax.SetNoVersion()
            End If

          ' Both members set AllowChannelSizeMax to no version. They differ only in DevDistrict's
          ' HideSample and IgnoresFeatFile and DevPhoneServer's GB_IGMPKeepAlive key.
          ' SIPAddressList is given a version only in this case.
          Case DeviceEnums.DeviceTypes.DevDistrict, DeviceEnums.DeviceTypes.DevPhoneServer
            TypeKnown = True
            DevFeats.AllowWebConfig = True
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasCpuInfo = True
            DevFeats.HasFailover = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.Extended
            DevFeats.ResetACKRequired = True
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevIsSoftware
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.AllowChannelSizeExt.SetVersion(2, 3)
            DevFeats.GroupMulticast.SetVersion(1, 8)
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.SeparateHost.SetVersion(1, 15)
            DevFeats.SIPAddressList.SetVersion(2, 1)
            DevFeats.StoresLastUpdate.SetVersion(1, 24)
            DevFeats.UseAltSSHPort.SetVersion(3, 1)
            DevFeats.UseDebugPorts.SetVersion(3, 0)
            If DevType = DeviceEnums.DeviceTypes.DevDistrict Then
              DevFeats.HideSample = True
              DevFeats.IgnoresFeatFile = True
              DevFeats.AllowChannelSizeMax.SetNoVersion()
            ElseIf DevType = DeviceEnums.DeviceTypes.DevPhoneServer Then
              DevFeats.AllowChannelSizeMax.SetNoVersion()
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            End If

          ' DevSoftPage is the only type with WindowsPlatform, FixedNetwork or
          ' HasChannelDNDOverride. It sets UseVolumeOffsets without AddVolOffsets, so it gets no
          ' VolOffset_ keys.
          Case DeviceEnums.DeviceTypes.DevSoftPage
            TypeKnown = True
            DevFeats.ExcludeFromCache = True
            DevFeats.FixedNetwork = True
            DevFeats.HasChannelDNDOverride = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresDHCP = True
            DevFeats.IgnoresFeatFile = True
            DevFeats.ResetACKRequired = True
            DevFeats.SetupPortType = DeviceEnums.SetupPortTypes.Secondary
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevNotUsed
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.UseVolumeOffsets = True
            DevFeats.WindowsPlatform = True
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetVersion(2, 0)
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()

          ' DevGeneric is the only type with NeedsFirmware. It sets neither HasSyslog nor
          ' CanBeSupervised.
          Case DeviceEnums.DeviceTypes.DevGeneric
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.IgnoresCodes = True
            DevFeats.NeedsFirmware = True
            DevFeats.ShellEnabled = True
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None

          ' The two Nortel cases are identical except for HasNortelProps, which only the trunk
          ' sets.
          Case DeviceEnums.DeviceTypes.DevNortelStn
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasGroupCache = True
            DevFeats.HasNortel = True
            DevFeats.HasSyslog = True
            DevFeats.ShellEnabled = True
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)

          Case DeviceEnums.DeviceTypes.DevNortelTrunk
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasGroupCache = True
            DevFeats.HasNortel = True
            DevFeats.HasNortelProps = True
            DevFeats.HasSyslog = True
            DevFeats.ShellEnabled = True
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)

          ' Neither clock type sets TimeLevel. Their ClockInfo therefore survives the zero test
          ' after the Select only if the constructor's TimeLevel is non-zero.
          Case DeviceEnums.DeviceTypes.DevDigitalClock, DeviceEnums.DeviceTypes.DevAnalogClock
            TypeKnown = True
            AddNtpOverride = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.ShellEnabled = True
            DevFeats.ResetMsgAllowed.SetVersion(2, 17)
            DevFeats.UseDebugPorts.SetVersion(2, 21)
            DevFeats.VersionInfo.SetVersion(3, 0)
            ' Of the two clock types, only DevDigitalClock gets Fmt24Hour.
            If DevType = DeviceEnums.DeviceTypes.DevDigitalClock Then
              DevFeats.Fmt24Hour.SetAllVersion()
            End If

          ' The two VCS hybrid types are the only ones with HasSerialCards, UseHuntGroups,
          ' PropType Hybrid and a CardInfo object. CanDetachInputs is set, to no version, only
          ' here.
          Case DeviceEnums.DeviceTypes.DevVCSHybrid, DeviceEnums.DeviceTypes.DevVCSExpand
            TypeKnown = True
            DevFeats.AllowFullSyslog = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.AltBinDir = ALT_BIN_DIR
            DevFeats.AutoDestLookup = True
            DevFeats.BaseAddrStyle = DeviceEnums.AddrStyles.IPOnly
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.InputFuncDefault = 3
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelPrivacyTone = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSacFile = True
            DevFeats.HasSerialCards = True
            DevFeats.HasSyslog = True
            DevFeats.HasSyslogHistory = True
            DevFeats.PropType = DeviceEnums.PropTypes.Hybrid
            DevFeats.RelayFuncDefault = 0
            DevFeats.ResetACKRequired = True
            DevFeats.ShellEnabled = True
            DevFeats.UseHuntGroups = True
            DevFeats.ChannelPaging.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetAllVersion()
            ' Codecs_G722 is 1.15 here and 1.8 for DevVCSAdmin. No other type sets it.
            DevFeats.Codecs_G722.SetVersion(1, 15)
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.CanDetachInputs.SetNoVersion()
            ' A new VCSCardInfo is made for each of the two types. InitCardInfo can end in two
            ' ways: a False return keeps the entry and marks the result False, while an exception
            ' goes to the Catch and leaves this and every later type out of m_Info.
            DevFeats.CardInfo = New VCSDevice.VCSCardInfo
            ' A failed card-info load marks the whole result False, but the type is still added to
            ' m_Info with this CardInfo.
            If Not DevFeats.CardInfo.InitCardInfo(CType(DevType, DeviceEnums.DeviceTypes)) Then
              Ok = False
            End If

          ' DevTBGateway gives most channel, door and talkback features all versions and its SIP
          ' features 3.5 or 3.10. It is the only type with AllowChannelAutoDestMatch.
          Case DeviceEnums.DeviceTypes.DevTBGateway
            TypeKnown = True
            DevFeats.AllowChannelAutoDestMatch = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasChannelPrivacyTone = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            DevFeats.InputFuncDefault = 3
            ' IgnoreMain is also the InputState for DevSign and DevSignIC.
            DevFeats.InputState = DeviceEnums.InputStates.IgnoreMain
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.SplitDoorUnlock = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Used
            DevFeats.UseVolumeOffsets = True
            DevFeats.ChannelIncompleteMsg.SetAllVersion()
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetAllVersion()
            DevFeats.ChannelRingbackTone.SetAllVersion()
            DevFeats.ChannelSecAutoDest.SetAllVersion()
            DevFeats.DoorTime.SetAllVersion()
            DevFeats.DoorTimeExt.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.RealTimeVolume.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetVersion(3, 1)
            DevFeats.ScopeDefs.SetVersion(3, 10)
            DevFeats.SIPAutoDest.SetVersion(3, 5)
            DevFeats.SIPBackups.SetVersion(3, 5)
            DevFeats.SIPBusyVals.SetVersion(3, 10)
            DevFeats.SIPCallerID.SetVersion(3, 5)
            DevFeats.SIPCtrlTimers.SetVersion(3, 5)
            DevFeats.SIPEngConvert.SetVersion(3, 5)
            DevFeats.SIPExternIP.SetVersion(3, 5)
            DevFeats.SIPOptTimers.SetVersion(3, 10)
            DevFeats.SIPRegVals.SetVersion(3, 5)
            DevFeats.SIPSecAutoDest.SetVersion(3, 5)
            DevFeats.SIPSettings.SetVersion(3, 5)
            DevFeats.StunServer.SetVersion(3, 5)
            DevFeats.TalkbackVals.SetAllVersion()
            DevFeats.UseDebugPorts.SetVersion(3, 1)
            DevFeats.VersionInfo.SetVersion(3, 0)
            ' As in the door-unit case, the list is built from KnownSet as it stands here; this
            ' case adds nothing to KnownSet.
            sList = GetStndInputFunctions(CType(DevType, DeviceEnums.DeviceTypes), DeviceEnums.InputTypes.Normal, DevFeats.KnownSet)
            If sList.Contains(DeviceEnums.InputFuncsStnd.PushToPage) Then
              DevFeats.InputPushToPage.SetAllVersion()
            End If

          ' These three are hidden, excluded from the cache and code list, and the only types
          ' marked LSSDevice. They set no HasSyslog and add no KnownSet keys.
          Case DeviceEnums.DeviceTypes.DevVEM, DeviceEnums.DeviceTypes.DevRGM, DeviceEnums.DeviceTypes.DevAEM
            TypeKnown = True
            DevFeats.DeviceVisible = False
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HideSample = True
            DevFeats.IgnoresDHCP = True
            DevFeats.IgnoresFeatFile = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LSSDevice = True
            DevFeats.ShellEnabled = True

          ' DevRouter gets its NTP keys through AddNtpOverride. It is the only type with
          ' RouterVals and the UTM_ keys, and it shares SetupPortType with DevSoftPage.
          Case DeviceEnums.DeviceTypes.DevRouter
            'new-style UTMs
            TypeKnown = True
            AddNtpOverride = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.RouterVals = True
            DevFeats.SetupPortType = DeviceEnums.SetupPortTypes.Router
            DevFeats.ShellEnabled = True
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.UTM_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.UTM_LoopBlocking)

          ' DevELaunch has the server-software flags (web config, failover, CPU info, Extended
          ' logging, RevIsSoftware) but no channel or dial-code features. Its UseAltSSHPort is 0.2
          ' against 3.1 for the app-server and district cases.
          Case DeviceEnums.DeviceTypes.DevELaunch
            TypeKnown = True
            DevFeats.AllowWebConfig = True
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasCpuInfo = True
            DevFeats.HasFailover = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.Extended
            DevFeats.ResetACKRequired = True
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevIsSoftware
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseAltSSHPort.SetVersion(0, 2)
            DevFeats.UseDebugPorts.SetAllVersion()

          ' DevSign and DevSignIC share this case. Both get the clock colour and format keys
          ' through the two flags, and the SignCD_, Sign_, GB_IGMPKeepAlive and SNMP keys after
          ' the If go to both.
          Case DeviceEnums.DeviceTypes.DevSign, DeviceEnums.DeviceTypes.DevSignIC
            TypeKnown = True
            AddNtpOverride = True
            AddClockColor = True
            AddClockFormat = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromCache = True
            ' FlashStyle is Text here, Audio for the Plus speakers and Both for the sign speakers.
            ' The IC_ block after the Select tests only for Both.
            DevFeats.FlashStyle = DeviceEnums.FlashStyles.Text
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            DevFeats.InputState = DeviceEnums.InputStates.IgnoreMain
            DevFeats.ShellEnabled = True
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.ScopeDefs.SetVersion(3, 20)
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            If DevType = DeviceEnums.DeviceTypes.DevSignIC Then
              DevFeats.IC_Main.SetAllVersion()
              DevFeats.WebStatus.SetVersion(3, 17)
            Else
              ' Only the non-IC sign gets FlashGroups at 3.19.37 and the SynApps keys. The sign
              ' speakers split the same way on their IC type.
              DevFeats.FlashGroups.SetVersion(3, 19, 37)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Input)
            End If

            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SignCD_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_LightSensor)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_FixedBrightness)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)

          ' Five sign speaker types. After the shared block, three separate Ifs (not one ElseIf
          ' chain) split them: call-answer keys, IC or non-IC, and one-way or two-way.
          ' DevDualSignSpkr, for example, takes the call-answer branch, the non-IC branch and the
          ' two-way branch.
          Case DeviceEnums.DeviceTypes.DevSignSpkr, DeviceEnums.DeviceTypes.DevSignSpkrIC, DeviceEnums.DeviceTypes.DevDualSignSpkr,
               DeviceEnums.DeviceTypes.DevOWSignSpkr, DeviceEnums.DeviceTypes.DevOWDualSignSpkr
            TypeKnown = True
            AddNtpOverride = True
            AddClockColor = True
            AddClockFormat = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.FlashStyle = DeviceEnums.FlashStyles.Both
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            DevFeats.InputFuncDefault = 3
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Used
            DevFeats.UseVolumeOffsets = True
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetAllVersion()
            DevFeats.DoorTime.SetAllVersion()
            DevFeats.DoorTimeExt.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.RealTimeVolume.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.ScopeDefs.SetVersion(3, 20)
            DevFeats.SIPBackups.SetAllVersion()
            DevFeats.SIPBusyVals.SetVersion(3, 20)
            DevFeats.SIPCallerID.SetAllVersion()
            DevFeats.SIPCtrlTimers.SetAllVersion()
            DevFeats.SIPEngConvert.SetAllVersion()
            DevFeats.SIPExternIP.SetAllVersion()
            DevFeats.SIPOptTimers.SetVersion(3, 20)
            DevFeats.SIPRegVals.SetAllVersion()
            DevFeats.SIPRelayTone.SetAllVersion()
            DevFeats.SIPSettings.SetAllVersion()
            DevFeats.StunServer.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.UseInputConfig.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            ' KnownSet is passed before any of this case's additions below, so those additions
            ' don't feed into the list.
            sList = GetStndInputFunctions(CType(DevType, DeviceEnums.DeviceTypes), DeviceEnums.InputTypes.Normal, DevFeats.KnownSet)
            If sList.Contains(DeviceEnums.InputFuncsStnd.PushToPage) Then
              DevFeats.InputPushToPage.SetAllVersion()
            End If
            ' DevSignSpkrIC, DevOWSignSpkr and DevOWDualSignSpkr do not get these three input
            ' keys.
            If DevType = DeviceEnums.DeviceTypes.DevSignSpkr Or DevType = DeviceEnums.DeviceTypes.DevDualSignSpkr Then
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_CallAnswerInput)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_DND)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_SiteManager)
            End If
            If DevType = DeviceEnums.DeviceTypes.DevSignSpkrIC Then
              DevFeats.IC_Main.SetAllVersion()
              DevFeats.WebStatus.SetVersion(3, 17)
            Else
              DevFeats.FlashGroups.SetVersion(3, 19, 37)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SynApps_Input)
            End If
            ' DevOWSignSpkr and DevOWDualSignSpkr get FixedOW and no volume offsets, CID or privacy
            ' tone. DevSignSpkr, DevSignSpkrIC and DevDualSignSpkr get Dual mode, volume offsets and
            ' the full input and supervision key set.
            If DevType = DeviceEnums.DeviceTypes.DevOWSignSpkr Or DevType = DeviceEnums.DeviceTypes.DevOWDualSignSpkr Then
              ' These two get FixedOW like the Plus one-way speakers. AddVolOffsets stays False,
              ' so they get no VolOffset_ keys even though UseVolumeOffsets is True.
              DevFeats.DefaultPrivacyTone = False
              DevFeats.OneWayMode = DeviceEnums.OneWayModes.FixedOW
            Else
              ' DevSignSpkr, DevSignSpkrIC and DevDualSignSpkr set AddVolOffsets here, which adds
              ' the four offset keys after the Select.
              AddVolOffsets = True
              DevFeats.HasChannelCID = True
              DevFeats.HasChannelPrivacyTone = True
              DevFeats.OneWayGlobal = True
              DevFeats.OneWayMode = DeviceEnums.OneWayModes.Dual
              DevFeats.ChannelIncompleteMsg.SetAllVersion()
              DevFeats.ChannelRecVol.SetAllVersion()
              DevFeats.ChannelRingbackTone.SetAllVersion()
              DevFeats.OneWayFlag.SetAllVersion()
              DevFeats.TalkbackVals.SetAllVersion()
              ' Among the sign speakers, only these three two-way types get SignCD_Main. DevSign
              ' and DevSignIC add it in their own case whatever their variant.
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SignCD_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SignCD_Relay)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_AltInputConfig)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_VoxRelay)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_StealthMode)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DialCodeGroup)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_LockdownInput)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_VolumeUpDown)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_SIPFwdRequest)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_ValidityDelay)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Inputs_IgnoreBoot)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.InputSuper_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.LineSuper_Main, 1)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.LineSuper_Self)
            End If
            ' Every key from here to the Sign_Language test goes to all five sign speaker types.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Polycom_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_LightSensor)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_EcoMode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_FixedBrightness)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_TimedBrightness)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FlashOnCalls)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.CallStatus_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.CallStatus_Display)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_AudioStatus)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_SecondarySpeaker)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_RelayPriority)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TLSTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_SRTP)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            ' Sign_Language is added only when the conversion gives non-blank text.
            sTmp2 = EnumSupport.EnumValsToStringList(New List(Of Integer) From {1, 2})
            If Not String.IsNullOrWhiteSpace(sTmp2) Then
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_Language, sTmp2)
            End If

          ' DevMailServer and DevCCServer have identical settings except HideSample, which only
          ' the mail server sets.
          Case DeviceEnums.DeviceTypes.DevMailServer
            TypeKnown = True
            DevFeats.HideSample = True
            DevFeats.AllowWebConfig = True
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasCpuInfo = True
            DevFeats.HasFailover = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.Extended
            DevFeats.ResetACKRequired = True
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevIsSoftware
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseAltSSHPort.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()

          Case DeviceEnums.DeviceTypes.DevCCServer
            TypeKnown = True
            DevFeats.AllowWebConfig = True
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasCpuInfo = True
            DevFeats.HasFailover = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.Extended
            DevFeats.ResetACKRequired = True
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevIsSoftware
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseAltSSHPort.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()

          ' DevVCSAdmin shares AltBinDir, IPOnly addressing and the syslog history flags with the
          ' VCS hybrid case. It has PropType Admin and no CardInfo, so it has no card-info load
          ' that could fail.
          Case DeviceEnums.DeviceTypes.DevVCSAdmin
            TypeKnown = True
            DevFeats.AllowFullSyslog = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.AltBinDir = ALT_BIN_DIR
            DevFeats.AutoDestItem = True
            DevFeats.BaseAddrStyle = DeviceEnums.AddrStyles.IPOnly
            DevFeats.BoxNameLen = 30
            DevFeats.ChannelDescLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.InputFuncDefault = 0
            DevFeats.HasChannelCID = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSacFile = True
            DevFeats.HasSyslog = True
            DevFeats.HasSyslogHistory = True
            DevFeats.PropType = DeviceEnums.PropTypes.Admin
            DevFeats.RelayFuncDefault = 0
            DevFeats.ResetACKRequired = True
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.ChannelPreAnnounce.SetAllVersion()
            DevFeats.Codecs_G722.SetVersion(1, 8)
            ' IODialCode is 1.7 here and all versions for DevClockGW. No other type sets it.
            DevFeats.IODialCode.SetVersion(1, 7)
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()

          ' DevSerialGW is the only type with HasSerialProps. It adds no KnownSet keys and sets no
          ' Add flag.
          Case DeviceEnums.DeviceTypes.DevSerialGW
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasSerialProps = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.ShellEnabled = True
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()

          ' DevStrobe is the only type with HasStrobeProps and StrobeAdvanced, and the only one
          ' with SIP_NightRingStandard and GB_StrobePriority.
          Case DeviceEnums.DeviceTypes.DevStrobe
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.HasGroupCache = True
            DevFeats.HasStrobeProps = True
            DevFeats.HasSyslog = True
            DevFeats.InputFuncDefault = 255
            DevFeats.ShellEnabled = True
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ChannelPaging.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.SIPBackups.SetAllVersion()
            DevFeats.SIPCtrlTimers.SetAllVersion()
            DevFeats.SIPEngConvert.SetAllVersion()
            DevFeats.SIPExternIP.SetAllVersion()
            DevFeats.SIPOptTimers.SetVersion(3, 20)
            DevFeats.SIPRegVals.SetAllVersion()
            DevFeats.SIPSettings.SetAllVersion()
            DevFeats.StrobeAdvanced.SetVersion(3, 19, 50)
            DevFeats.StunServer.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.UseInputConfig.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_NightRingStandard)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_StrobePriority)

          ' DevStnPgCtl splits its SIP channels into 1 basic and 4 enhanced. SIPEnhancedChannels,
          ' HasEngrInfo and PropType UPI are set for no other type, and DevSipCtl is the only
          ' other type with SIPBasicChannels.
          Case DeviceEnums.DeviceTypes.DevStnPgCtl
            TypeKnown = True
            AddNtpOverride = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasEngrInfo = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            DevFeats.PropType = DeviceEnums.PropTypes.UPI
            DevFeats.ShellEnabled = True
            DevFeats.SIPBasicChannels = 1
            DevFeats.SIPEnhancedChannels = 4
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.ChannelFwdNoAnswer.SetAllVersion()
            DevFeats.ChannelPaging.SetAllVersion()
            DevFeats.CodeTranslation.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.SIPAutoDest.SetAllVersion()
            DevFeats.SIPBackups.SetAllVersion()
            DevFeats.SIPBusyVals.SetAllVersion()
            DevFeats.SIPCallerID.SetAllVersion()
            DevFeats.SIPCtrlTimers.SetAllVersion()
            DevFeats.SIPEngConvert.SetAllVersion()
            DevFeats.SIPExternIP.SetAllVersion()
            DevFeats.SIPOptTimers.SetAllVersion()
            DevFeats.SIPRegVals.SetAllVersion()
            DevFeats.SIPSettings.SetAllVersion()
            DevFeats.StunServer.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_MultiCall)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_CallPriority)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Enhanced, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_NightRingEnhanced)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_RingTimeout)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TLSTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkMode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkDialCode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_SRTP)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_IntercomFwd)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.ValGateway_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.ValGateway_AutoDTMF)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FXOOutOrig)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FXOOutVolume)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DialToneType)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_AutoDTMFDes)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_NightRingTone, KNOWN_RING_TONES)
            ' sTmp becomes "-12,12", the same range form used for the volume offsets.
            sTmp = String.Format("{0},{1}", -12, 12)
            ' The third argument True is passed only with the range strings and the DevIPConsole
            ' volume keys. All other Adds leave it out.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_NightRingOffset, sTmp, True)

          ' DeviceVisible is assigned before TypeKnown here, unlike the other cases. Nothing reads
          ' either value until after the Select, so the order has no effect.
          Case DeviceEnums.DeviceTypes.DevVAlert
            DevFeats.DeviceVisible = False
            TypeKnown = True
            DevFeats.AllowWebConfig = True
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.ResetACKRequired = True
            DevFeats.ShellEnabled = True
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.None
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()

          ' DevIPConsole sets AddVolOffsets itself but adds GB_NtpOverride, GB_SyslogTcp and
          ' GB_LLMNR directly. It is the only type with HasULawFiles, PasswdAsksCurrent,
          ' ChannelAutoAnswer or ChannelDisableSpeaker.
          Case DeviceEnums.DeviceTypes.DevIPConsole
            TypeKnown = True
            AddVolOffsets = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.AllowWebConfig = True
            DevFeats.CanBeSupervised = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasChannelPrivacyTone = True
            DevFeats.HasControlGroups = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.HasULawFiles = True
            ' FixedTB is also what DevEmergTower, DevVideoDoor and DevEmergTowerIC end up with in
            ' the door case.
            DevFeats.OneWayMode = DeviceEnums.OneWayModes.FixedTB
            DevFeats.PasswdAsksCurrent = True
            DevFeats.ResetACKRequired = True
            DevFeats.SingleClearDNS = True
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.ShellEnabled = True
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.UseVolumeOffsets = True
            DevFeats.ChannelAutoAnswer.SetAllVersion()
            DevFeats.ChannelDisableSpeaker.SetAllVersion()
            DevFeats.ChannelIncompleteMsg.SetAllVersion()
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPaging.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetAllVersion()
            DevFeats.ChannelRingbackTone.SetAllVersion()
            DevFeats.DoorTime.SetAllVersion()
            DevFeats.DoorTimeExt.SetAllVersion()
            DevFeats.GroupMembers.SetAllVersion()
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.RealTimeVolume.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.SIPBackups.SetAllVersion()
            DevFeats.SIPBusyVals.SetAllVersion()
            DevFeats.SIPCallerID.SetAllVersion()
            DevFeats.SIPCtrlTimers.SetAllVersion()
            DevFeats.SIPEngConvert.SetAllVersion()
            DevFeats.SIPExternIP.SetAllVersion()
            DevFeats.SIPOptTimers.SetAllVersion()
            DevFeats.SIPRegVals.SetAllVersion()
            DevFeats.SIPRelayTone.SetAllVersion()
            DevFeats.SIPSettings.SetAllVersion()
            DevFeats.StunServer.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            ' GB_SyslogTcp and GB_LLMNR below are also in the NTP block. Setting AddNtpOverride
            ' for this type would therefore repeat them as well as GB_NtpOverride.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FullDuplex)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_AudioStatus)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NoFwdTimeout)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_FwdNoAnswer)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NtpOverride)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_SyslogTcp)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_LLMNR)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TLSTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_SRTP)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_RingTones, KNOWN_RING_TONES)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_ServerInputs)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_CodeList)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_CodeTranslation)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Polycom_Main, 1)
            ' The names in this list match the three keys added below: xmtvol, then extrecvol and
            ' extxmtvol, the last two with "Handset". Change them together.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_VolumeControls, "xmtvol,extrecvol:Handset,extxmtvol:Handset", True)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_XmtVol, "", True)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_ExtRecVol, "Handset", True)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_ExtXmtVol, "Handset", True)

          ' DevSipCtl sets both ExcludeFromGlobalVolumes and UseVolumeOffsets. It goes into
          ' m_VolumeExclude, but without AddVolOffsets it gets no VolOffset_ keys. It alone gets
          ' the Secure_ keys and SIPPreAnnBasic.
          Case DeviceEnums.DeviceTypes.DevSipCtl
            TypeKnown = True
            AddNtpOverride = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromGlobalVolumes = True
            DevFeats.HasChannelAutoDest = True
            DevFeats.HasChannelCID = True
            DevFeats.HasChannelCodec = True
            DevFeats.HasChannelFwdBusy = True
            DevFeats.HasGroupCache = True
            DevFeats.HasGroupCtrl = True
            DevFeats.HasSyslog = True
            DevFeats.ShellEnabled = True
            ' Four basic SIP channels here, against one basic and four enhanced for DevStnPgCtl.
            DevFeats.SIPBasicChannels = 4
            DevFeats.SIPLevel = DeviceEnums.SIPLevels.Basic
            DevFeats.StaticCacheType = DeviceEnums.CacheTypes.Full
            DevFeats.UseVolumeOffsets = True
            DevFeats.ChannelFwdNoAnswer.SetAllVersion()
            DevFeats.ChannelRecVol.SetAllVersion()
            DevFeats.ChannelXmtVol.SetAllVersion()
            DevFeats.ChannelPreAnnounce.SetAllVersion()
            DevFeats.CodeTranslation.SetAllVersion()
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.SIPAutoDest.SetAllVersion()
            DevFeats.SIPBackups.SetAllVersion()
            DevFeats.SIPBusyVals.SetAllVersion()
            DevFeats.SIPCallerID.SetAllVersion()
            DevFeats.SIPCtrlTimers.SetAllVersion()
            DevFeats.SIPEngConvert.SetAllVersion()
            DevFeats.SIPExternIP.SetAllVersion()
            DevFeats.SIPOptTimers.SetAllVersion()
            DevFeats.SIPModeTrunk.SetAllVersion()
            DevFeats.SIPPreAnnBasic.SetAllVersion()
            DevFeats.SIPRegVals.SetAllVersion()
            DevFeats.SIPSettings.SetAllVersion()
            DevFeats.StunServer.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NoFwdTimeout)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DisableCallQueue)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_RelayPriority)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SNMP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.CallStatus_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.CallStatus_EndPoint)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TcpTransport)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TransVisible)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_ChannelMapping)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkMode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkDialCode)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_TrunkMultiDest)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_AnalogFailover)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_RingTimeout)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_MultiCall)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_IntercomFwd)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.SIP_Volumes)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Secure_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Secure_Source)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Secure_Dest)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Secure_AcceptInsecure)

          ' DevRCA has BoxNameLen 15 where every other case that sets it uses 30. It is the only
          ' type with BoxNameAsHost, IgnoresDNS, IgnoresHostName or DefaultDirectCtrlSense.
          Case DeviceEnums.DeviceTypes.DevRCA
            TypeKnown = True
            DevFeats.AllowFullSyslog = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.BaseAddrStyle = DeviceEnums.AddrStyles.IPOnly
            DevFeats.BoxNameAsHost = True
            DevFeats.BoxNameLen = 15
            DevFeats.DefaultDirectCtrlSense = 1350
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasSyslog = True
            DevFeats.HasSyslogHistory = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresDHCP = True
            DevFeats.IgnoresDNS = True
            DevFeats.IgnoresHostName = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.None
            DevFeats.PropType = DeviceEnums.PropTypes.RCA
            DevFeats.ResetACKRequired = True
            DevFeats.ShellEnabled = True
            DevFeats.StartupRevType = DeviceEnums.StartupRevTypes.RevNotUsed
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()

          ' DevTLI adds only the TLI_ keys, with a count and a colour list that must agree.
          Case DeviceEnums.DeviceTypes.DevTLI
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.CanBeSupervised = True
            DevFeats.ClockInfo = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasGroupCache = True
            DevFeats.HasSyslog = True
            DevFeats.IgnoresPropVals = True
            DevFeats.ShellEnabled = True
            DevFeats.GroupMulticast.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetAllVersion()
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.TLI_Main, 1)
            ' The count 3 matches the three colour names on the next line.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.TLI_Count, 3)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.TLI_Colors, "Green,Yellow,Red")

          ' DevClockGW adds two of the six NTP-block keys itself, GB_NtpMultiServers and
          ' GB_NtpOverride. It therefore lacks GB_NtpDynamic, GB_DefaultDHCP, GB_SyslogTcp and
          ' GB_LLMNR. DHCPFirst, ForceCommCheck, LiveTimeAdjust and SetSysTimeVal are set for no
          ' other type.
          Case DeviceEnums.DeviceTypes.DevClockGW
            TypeKnown = True
            DevFeats.AllowFullSyslog = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.AltBinDir = ALT_BIN_DIR
            DevFeats.BoxNameLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.DefaultNtpOrder = DeviceEnums.NtpOrders.DHCPFirst
            DevFeats.ExcludeFromCache = True
            DevFeats.ForceCommCheck = True
            DevFeats.HasSyslog = True
            DevFeats.HasSyslogHistory = True
            DevFeats.InputFuncDefault = 0
            DevFeats.PropType = DeviceEnums.PropTypes.ClockGW
            DevFeats.RelayFuncDefault = 0
            DevFeats.ResetACKRequired = True
            DevFeats.ShellEnabled = True
            DevFeats.IODialCode.SetAllVersion()
            DevFeats.LiveTimeAdjust.SetAllVersion()
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.SetSysTimeVal.SetAllVersion()
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NtpMultiServers)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NtpOverride)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.RelaySched_Main)
            ' RelaySched_Events is given 100, while RelaySched_Main carries no second argument.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.RelaySched_Events, 100)

          ' DevIPHeadend is the only type with TimeLevel ServerOnly, AllowShutdown, HasVMInfo,
          ' TimeZoneAdjust, UseValNetInfo or TimeServerOnly. It shares SingleClearDNS with
          ' DevIPConsole.
          Case DeviceEnums.DeviceTypes.DevIPHeadend
            TypeKnown = True
            DevFeats.AllowProgramFirmware = True
            DevFeats.AllowShutdown = True
            DevFeats.AllowWebConfig = True
            DevFeats.BoxNameLen = 30
            DevFeats.CanBeSupervised = True
            DevFeats.ExcludeFromCache = True
            DevFeats.ExcludeFromCodeList = True
            DevFeats.HasCpuInfo = True
            DevFeats.HasVMInfo = True
            DevFeats.IgnoresCodes = True
            DevFeats.IgnoresPropVals = True
            DevFeats.LogLevelStyle = DeviceEnums.LogLevelStyles.None
            DevFeats.ResetACKRequired = True
            DevFeats.ShellEnabled = True
            DevFeats.SingleClearDNS = True
            DevFeats.TimeLevel = DeviceEnums.TimeLevels.ServerOnly
            DevFeats.TimeZoneAdjust = True
            DevFeats.UseValNetInfo = True
            DevFeats.PasswdMsg.SetAllVersion()
            DevFeats.ResetMsgAllowed.SetAllVersion()
            DevFeats.TimeServerOnly.SetVersion(1, 15)
            DevFeats.UseDebugPorts.SetAllVersion()
            DevFeats.VersionInfo.SetVersion(1, 13)

          Case Else
            ' An enum member with no case here gets no entry in m_Info and makes the whole call
            ' return False, though the loop still builds every other type. Adding a member to
            ' DeviceTypes needs a matching case.
            Ok = False

        End Select

        ' Types not handled by a case skip every step from here on, and their DevFeats is dropped
        ' when the loop moves on.
        If TypeKnown Then
          ' This runs after the Select, so it overrides any case. A type whose TimeLevel is zero
          ' never reports ClockInfo, even if its case set it. Only types that still have ClockInfo
          ' get the 1.10 Posix-time version; the rest keep TimePosixByRev as constructed.
          If CInt(DevFeats.TimeLevel) = 0 Then
            DevFeats.ClockInfo = False
            DevFeats.TimePosixByRev.SetNoVersion()
          ElseIf DevFeats.ClockInfo Then
            DevFeats.TimePosixByRev.SetVersion(1, 10)
          End If
        End If

        ' TypeKnown stays False only through Case Else, so this repeats that result. The branch
        ' below runs for every type a case handled.
        If Not TypeKnown Then
          Ok = False
        Else
          ' CommSettings is filled for every known type here, after its case, so cases don't set
          ' it themselves.
          DevFeats.CommSettings = GetCommSettings(CType(DevType, DeviceEnums.DeviceTypes))

          ' DevIPConsole and DevClockGW add GB_NtpOverride themselves and leave AddNtpOverride False, so each
          ' key is added once per type. A case should use one route or the other.
          If AddNtpOverride Then
            ' GB_IGMPKeepAlive is not part of this block. Each case that needs it adds it itself.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NtpMultiServers)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NtpOverride)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_NtpDynamic)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_DefaultDHCP)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_SyslogTcp)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.GB_LLMNR)
          End If

          ' Sign_ClockFormat is added only when the conversion returns non-blank text. A blank
          ' result leaves the key out rather than adding an empty list.
          If AddClockFormat Then
            ' A fresh set is built for each type that reaches here, so the conversion input never
            ' carries over from an earlier pass.
            Dim tmpSet As New HashSet(Of Integer)
            tmpSet.Add(7)
            tmpSet.Add(8)
            ' EnumToStringList takes the enum type and the chosen integers. The Sign_Language
            ' conversion instead uses EnumValsToStringList with a list only.
            sTmp2 = EnumSupport.EnumToStringList(GetType(DeviceEnums.ClockFormats), tmpSet)
            If Not String.IsNullOrWhiteSpace(sTmp2) Then
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_ClockFormat, sTmp2)
            End If
          End If

          ' As with the clock format, a blank conversion result leaves Sign_ClockColor out.
          If AddClockColor Then
            Dim tmpSet As New HashSet(Of Integer)
            tmpSet.Add(3)
            tmpSet.Add(5)
            tmpSet.Add(6)
            tmpSet.Add(7)
            ' Same helper and the same blank-result handling as the clock format above, but with
            ' the SignColors enum.
            sTmp2 = EnumSupport.EnumToStringList(GetType(DeviceEnums.SignColors), tmpSet)
            If Not String.IsNullOrWhiteSpace(sTmp2) Then
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.Sign_ClockColor, sTmp2)
            End If
          End If

          ' The offset limits become the strings "-12,12" for ring tone, ringback and privacy, and
          ' "-24,12" for pre-announce. Pre-announce thus has a lower first value than the other
          ' three.
          If AddVolOffsets Then
            sTmp = String.Format("{0},{1}", -12, 12)
            ' Six types reach this block: DevSpkrPlus, DevSpkrPlusIC, DevSignSpkr, DevSignSpkrIC,
            ' DevDualSignSpkr and DevIPConsole.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.VolOffset_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.VolOffset_RingTone, sTmp, True)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.VolOffset_Ringback, sTmp, True)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.VolOffset_Privacy, sTmp, True)
            sTmp = String.Format("{0},{1}", -24, 12)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.VolOffset_PreAnn, sTmp, True)
          End If

          ' This runs for every type with IC_Main possible (DevPageIC, DevOWSpkrPlusIC, DevSpkrPlusIC,
          ' DevEmergTowerIC, DevSignIC and 40). It adds the IC_Manual key to KnownSet whether or not the
          ' case gave IC_Manual a version.
          If DevFeats.IC_Main.FeaturePossible Then
            ' DevSignSpkrIC is the IC type that sets every field the three tests in this block
            ' read: SIPSettings, a Basic SIPLevel and FlashStyle Both.
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_Main, 1)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_Manual)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_TimeCtrl)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_RtpTimeout)
            DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_DNSSrv)
            ' Both a SIPSettings version and a non-zero SIPLevel are needed. DevSignIC sets neither,
            ' so it never gets IC_SIPSupport.
            If DevFeats.SIPSettings.FeaturePossible And CInt(DevFeats.SIPLevel) <> 0 Then
              ' IC_SIPSupport depends on fields that the cases set before the Select ends.
              ' Changing a type's SIPSettings or SIPLevel therefore changes whether it gets this
              ' key.
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_SIPSupport)
            End If
            ' FlashStyle Both is set only in the sign speaker case, and of those types only
            ' DevSignSpkrIC has IC_Main. In this table, therefore, only DevSignSpkrIC gets these two
            ' keys.
            If DevFeats.FlashStyle = DeviceEnums.FlashStyles.Both Then
              ' These two keys are added only inside the IC_Main block, so a non-IC sign speaker
              ' never gets them despite its FlashStyle Both.
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_SignFontColor)
              DevFeats.KnownSet.Add(DeviceEnums.FeatureTypes.IC_ColorPriority)
            End If
          End If

          ' FullAddrStyle is filled in only for types whose BaseAddrStyle is still the zero value
          ' and that have no FullAddrStyle version of their own.
          If CInt(DevFeats.BaseAddrStyle) = 0 Then
            ' DevPage, for example, sets neither BaseAddrStyle nor FullAddrStyle, so it depends on
            ' the constructor defaults here. DevIOUnit keeps the 3.5 version its case set.
            If DevFeats.FullAddrStyle.FeaturePossible = False Then
              'turn on for all boxes right now 5/3/21
              DevFeats.FullAddrStyle.SetAllVersion()
            End If
          End If

          ' Every KnownSet addition for a type, including the shared blocks above, must come
          ' before this line, because the set is marked locked here.
          DevFeats.KnownSet.Locked = True 'not supposed to add any more values
          ' Dictionary.Add throws on a repeated key. Two enum members with the same integer value
          ' would therefore end in the Catch with a False result, and m_Info would keep only the
          ' types added before that point.
          m_Info.Add(DevType, DevFeats)
          ' m_VolumeExclude collects only known types. Here, DevStation, DevTrunk, DevSipCtl and
          ' DevIOUnit set ExcludeFromGlobalVolumes.
          If DevFeats.ExcludeFromGlobalVolumes Then
            ' This comes after m_Info.Add, so if that Add throws, the type is left out of both
            ' collections.
            m_VolumeExclude.Add(DevType)
          End If
        End If
      Next I

      ' Reached only after every enum value is processed. A False here still leaves m_Info usable
      ' for the types that were catalogued.
      Return Ok
    Catch ex As Exception
      ' Any exception ends the whole build. m_Info keeps the types added before it, and the rest
      ' are missing.
      Trace.WriteLine(ex.ToString)
      ' Trace.WriteLine sends the exception text to the configured trace listeners. The caller
      ' sees only False and cannot tell this apart from an unknown type or a failed card-info
      ' load.
      Return False
    End Try

  End Function

End Class
