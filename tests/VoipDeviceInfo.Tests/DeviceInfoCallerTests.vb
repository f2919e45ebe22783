Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Each test builds its own DeviceInfo through NewInfo; TranslatePlatform and
''' GetFeatureTypesForGroups are shared and are called without an instance.
''' </summary>
Public Class DeviceInfoCallerTests
    Private Shared Function NewInfo() As DeviceInfo
        Dim Info As New DeviceInfo
        Info.InitDeviceInfo()
        Return Info
    End Function

    <Fact>
    Public Sub LegacySecurityBecomesFeaturesOnlyWhereTheFirmwareHadIt()
        Dim Info As DeviceInfo = NewInfo()
        Dim Station As Integer = DeviceEnums.DeviceTypes.DevStation
        ' The same empty set is passed to every call, so the test can tell a new set from the
        ' input returned unchanged.
        Dim Empty As New FeatureSet("00-11-22-33-44-55")

        Dim Converted As FeatureSet = Info.ConvertLegacySecurity(Station, Empty, New Version(4, 0, 0), "")
        Assert.True(Converted.Contains(DeviceEnums.FeatureTypes.Secure_Dest))
        Assert.True(Converted.Contains(DeviceEnums.FeatureTypes.Secure_Source))
        Assert.True(Converted.Contains(DeviceEnums.FeatureTypes.LanSecurityUseChannelKey))
        ' A count of 0 after conversion proves the three features went into a new FeatureSet and
        ' not into Empty.
        Assert.Equal(0, Empty.Count)

        ' Older firmware, or an older platform, keeps the set as it is.
        Assert.Same(Empty, Info.ConvertLegacySecurity(Station, Empty, New Version(3, 9, 0), ""))
        ' Version 4.0.0 with platform "COLDFIRE" returns the same instance, so the platform
        ' argument alone can block the conversion.
        Assert.Same(Empty, Info.ConvertLegacySecurity(Station, Empty, New Version(4, 0, 0), "COLDFIRE"))
    End Sub

    <Fact>
    Public Sub OnlySelectableOneWayTypesGetTheSuffix()
        Dim Info As DeviceInfo = NewInfo()
        ' The base text and type stay the same, so the boolean alone picks (OW) or (TB);
        ' DevEmergTower gets no suffix even with True.
        Assert.Equal("Speaker (OW)", Info.BuildDevTypeDesc("Speaker", DeviceEnums.DeviceTypes.DevSpkrPlus, True))
        Assert.Equal("Speaker (TB)", Info.BuildDevTypeDesc("Speaker", DeviceEnums.DeviceTypes.DevSpkrPlus, False))
        Assert.Equal("Tower", Info.BuildDevTypeDesc("Tower", DeviceEnums.DeviceTypes.DevEmergTower, True))
    End Sub

    <Fact>
    Public Sub SoftwareRevTakesTheBuildFromTheStartupRevWhereItIsTheSoftware()
        Dim Info As DeviceInfo = NewInfo()
        ' Only DevAppServer takes build 17 from "2.5.17"; a page device keeps its own 2.5.0, and a
        ' missing version gives an empty string.
        Assert.Equal("2.5.17", Info.FixSoftwareRev(New Version(2, 5, 0), "2.5.17", DeviceEnums.DeviceTypes.DevAppServer))
        Assert.Equal("2.5.0", Info.FixSoftwareRev(New Version(2, 5, 0), "2.5.17", DeviceEnums.DeviceTypes.DevPage))
        Assert.Equal("", Info.FixSoftwareRev(Nothing, "2.5.17", DeviceEnums.DeviceTypes.DevAppServer))
    End Sub

    <Fact>
    Public Sub PlatformAliasesShareOneName()
        Assert.Equal("BLACKFIN", DeviceInfo.TranslatePlatform("blkfin"))
        Assert.Equal("COLDFIRE", DeviceInfo.TranslatePlatform("COLD"))
        Assert.Equal("ALL_BLACKFIN", DeviceInfo.TranslatePlatform("ALL_BLKFIN"))
        Assert.Equal("", DeviceInfo.TranslatePlatform(" "))
    End Sub

    <Fact>
    Public Sub ChannelHostGroupCarriesItsFeature()
        ' The group BaseAccess reads a renamed box's features with
        Dim Types As List(Of DeviceEnums.FeatureTypes) = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups) From {DeviceEnums.FeatureGroups.ChHost})
        Assert.Equal({DeviceEnums.FeatureTypes.ChannelHost}, Types.ToArray)
    End Sub
End Class
