Imports VoipDeviceInfo
Imports VoipDeviceInfo.VCSDevice
Imports Xunit

Public Class InitDeviceInfoTests
    <Fact>
    Public Sub EveryDeviceTypeGetsItsInfo()
        Dim Info As New DeviceInfo
        Assert.True(Info.InitDeviceInfo())
        For Each DevType As DeviceEnums.DeviceTypes In [Enum].GetValues(GetType(DeviceEnums.DeviceTypes))
            Dim Feats As DeviceFeatures = Info(DevType)
            Assert.NotNull(Feats)
            Assert.Equal(CInt(DevType), Feats.DevType)
            Assert.True(Feats.KnownSet.Locked)
        Next
        ' The hybrid and expansion chassis carry their station card list.
        Assert.Equal(5, Info(DeviceEnums.DeviceTypes.DevVCSHybrid).CardInfo.GetItems().Count)
        Assert.Contains(CInt(DeviceEnums.DeviceTypes.DevStation), Info.GlobalVolumeExclude)
    End Sub

    <Fact>
    Public Sub PushToPageFollowsTheStandardInputFunctions()
        Dim Info As New DeviceInfo
        Info.InitDeviceInfo()
        ' A talkback speaker offers push to page, so it also knows the override key.
        Assert.True(Info(DeviceEnums.DeviceTypes.DevSpkrPlus).InputPushToPage.FeaturePossible)
        Assert.True(Info(DeviceEnums.DeviceTypes.DevSpkrPlus).KnownSet.Contains(DeviceEnums.FeatureTypes.GB_OverrideOrigPage))
        ' A one-way sign speaker has no microphone to page from.
        Assert.False(Info(DeviceEnums.DeviceTypes.DevOWSignSpkr).InputPushToPage.FeaturePossible)
    End Sub

    <Fact>
    Public Sub NextGenPlatformsAlwaysUseSecureComms()
        Dim Info As New DeviceInfo
        Info.InitDeviceInfo()
        Dim Page As DeviceFeatures = Info(DeviceEnums.DeviceTypes.DevPage)
        Assert.True(Page.AlwaysSecureComm(" imx "))
        Assert.False(Page.AlwaysSecureComm("COLDFIRE"))
        Assert.False(Page.AlwaysSecureComm(""))
    End Sub
End Class

Public Class VCSCardInfoTests
    <Fact>
    Public Sub ChannelSplitsIntoCardSlotAndPort()
        Assert.Equal(2, VCSCardInfo.GetCardNum(53))
        Assert.Equal(5, VCSCardInfo.GetCardPort(53))
        Assert.Equal(53, VCSCardInfo.GetAbsPort(2, 5))
        Assert.Equal(-1, VCSCardInfo.GetCardNum(-1))
        Assert.Equal("( 3:6 )", VCSCardInfo.GetPortString(53))
    End Sub

    <Fact>
    Public Sub InputsAndGroupMembersDependOnTheCardType()
        Dim Cards As New VCSCardInfo
        Assert.True(Cards.InitCardInfo(DeviceEnums.DeviceTypes.DevVCSHybrid))
        Dim Slots As New List(Of Integer) From {CardTypes.StationTB, CardTypes.StationOW, CardTypes.StationHalf25V, CardTypes.None}
        ' Talkback card: every port has an input and group members.
        Assert.True(Cards.HasInput(5, Slots))
        Assert.True(Cards.HasGroupMems(5, Slots))
        ' One-way card: group members but no inputs.
        Assert.False(Cards.HasInput(24 + 5, Slots))
        Assert.True(Cards.HasGroupMems(24 + 5, Slots))
        ' 12 point card: port 12 is a station without an input, port 13 is empty.
        Assert.True(Cards.HasStation(48 + 12, Slots))
        Assert.False(Cards.HasInput(48 + 12, Slots))
        Assert.False(Cards.HasStation(48 + 13, Slots))
        ' Empty slot and slots past the list answer False.
        Assert.False(Cards.HasStation(72, Slots))
        Assert.False(Cards.HasStation(96, Slots))
        Assert.True(Cards.HasTalkbackCards(Slots))
        Assert.False(Cards.HasTalkbackCards(New List(Of Integer) From {CardTypes.StationOW}))
    End Sub
End Class

Public Class SharedHelperTests
    <Fact>
    Public Sub StateChecksFollowTheirAllowAndDenyLists()
        Dim Loaded As Integer = DeviceEnums.ScanStates.StateLoaded
        Dim Unknown As Integer = DeviceEnums.ScanStates.StateUnknown
        Dim NeedsFirm As Integer = DeviceEnums.ScanStates.StateNeedsFirmware
        Dim Rescan As Integer = DeviceEnums.ScanStates.StateRescan
        ' Update, time and volume work only on a fully loaded device.
        Assert.True(DeviceInfo.StateAllowsUpdate(Loaded))
        Assert.False(DeviceInfo.StateAllowsUpdate(DeviceEnums.ScanStates.StateVersOK))
        ' Allow lists refuse undefined states; deny lists pass them.
        Assert.True(DeviceInfo.StateAllowsAssignIP(Loaded))
        Assert.False(DeviceInfo.StateAllowsAssignIP(99))
        Assert.False(DeviceInfo.StateAllowsSelectScan(Rescan))
        Assert.True(DeviceInfo.StateAllowsSelectScan(99))
        Assert.False(DeviceInfo.StateAllowsBoxListRec(Unknown))
        ' Password change is the one action a device with a bad password still allows.
        Assert.True(DeviceInfo.StateAllowsChangePasswd(DeviceEnums.ScanStates.StateBadPasswd))
        Assert.False(DeviceInfo.StateAllowsReset(DeviceEnums.ScanStates.StateBadPasswd))
        Assert.True(DeviceInfo.StateAllowsReplace(NeedsFirm))
        Assert.False(DeviceInfo.StateAllowsReplace(Loaded))
    End Sub

    <Fact>
    Public Sub RecoveryFollowsStateThenWasRecovered()
        Assert.True(DeviceInfo.StateAllowsRecovery(DeviceEnums.ScanStates.StateUnknown, False))
        Assert.False(DeviceInfo.StateAllowsRecovery(DeviceEnums.ScanStates.StateLoaded, True))
        Assert.True(DeviceInfo.StateAllowsRecovery(DeviceEnums.ScanStates.StateFirmOld, True))
        Assert.False(DeviceInfo.StateAllowsRecovery(DeviceEnums.ScanStates.StateFirmOld, False))
    End Sub

    <Fact>
    Public Sub SampleDevicesStartWithFFFFFF()
        Assert.True(DeviceInfo.IsSampleDevice("ff-ff-ff-00-00-01"))
        Assert.False(DeviceInfo.IsSampleDevice("00-FF-FF-FF-00-01"))
    End Sub

    <Fact>
    Public Sub InputFunctionRules()
        ' Only the strobe functions take a strobe group.
        Assert.True(DeviceInfo.InputFuncAllowsStrobeGroup(DeviceEnums.InputFuncsStnd.StrobeTimer))
        Assert.False(DeviceInfo.InputFuncAllowsStrobeGroup(DeviceEnums.InputFuncsStnd.CallSwitch))
        ' A disabled input has no supervision, delay or ignore-on-boot.
        Assert.False(DeviceInfo.InputFuncAllowsSupervise(DeviceEnums.InputFuncsStnd.NotActive))
        Assert.False(DeviceInfo.InputFuncAllowsValidityDelay(DeviceEnums.InputFuncsStnd.NotActive))
        Assert.False(DeviceInfo.InputFuncAllowsIgnoreBoot(DeviceEnums.InputFuncsStnd.VolumeUp))
        Assert.True(DeviceInfo.InputFuncAllowsIgnoreBoot(DeviceEnums.InputFuncsStnd.Lockdown))
        ' SIP forward requests need a configurable input style and a call or page function.
        Assert.True(DeviceInfo.InputFuncAllowsSIPFwdRequest(DeviceEnums.InputConfigStyles.SingleConfig, DeviceEnums.InputFuncsStnd.CallSwitch))
        Assert.False(DeviceInfo.InputFuncAllowsSIPFwdRequest(DeviceEnums.InputConfigStyles.FixedInputs, DeviceEnums.InputFuncsStnd.CallSwitch))
        Assert.False(DeviceInfo.InputFuncAllowsSIPFwdRequest(DeviceEnums.InputConfigStyles.SingleConfig, DeviceEnums.InputFuncsStnd.Lockdown))
    End Sub

    <Fact>
    Public Sub DSCPValuesAreShiftedIntoTheTrafficByte()
        Assert.Equal(184, DeviceInfo.TranslateDSCP(184))   'already a byte
        Assert.Equal(160, DeviceInfo.TranslateDSCP(5))     'precedence 5
        Assert.Equal(184, DeviceInfo.TranslateDSCP(46))    'EF code point
        Assert.Equal(13, DeviceInfo.TranslateDSCP(13))     'unknown stays
    End Sub

    <Fact>
    Public Sub GroupCodesTimeZonesAndSingleSelect()
        Assert.True(DeviceInfo.IsPolycomGroup("26", 2))
        Assert.True(DeviceInfo.IsPolycomGroup("0050", 4))
        Assert.False(DeviceInfo.IsPolycomGroup("51", 2))
        Assert.False(DeviceInfo.IsPolycomGroup("26", 3))
        Assert.Equal(-5, DeviceInfo.MapVIPTimeZoneToOffset(0))
        Assert.Equal(0, DeviceInfo.MapVIPTimeZoneToOffset(4))
        Assert.True(DeviceInfo.VerifyAllowsSingleSelect(DeviceEnums.VerifyTypes.UpdateSelected))
        Assert.False(DeviceInfo.VerifyAllowsSingleSelect(DeviceEnums.VerifyTypes.ResetAll))
    End Sub
End Class
