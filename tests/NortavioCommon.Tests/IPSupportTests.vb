Imports System.Net
Imports Nortavio.Common
Imports Xunit

Public Class IPSupportTests
    <Fact>
    Public Sub ValidIPFormatAcceptsOnlyFourOctetsUpTo255()
        ' Only four dotted octets of 0 to 255 are valid. 256, three octets, a letter and Nothing
        ' all fail.
        Assert.True(IPSupport.ValidIPFormat("192.168.1.10"))
        Assert.True(IPSupport.ValidIPFormat("255.255.255.0"))
        Assert.False(IPSupport.ValidIPFormat("192.168.1.256"))
        Assert.False(IPSupport.ValidIPFormat("192.168.1"))
        Assert.False(IPSupport.ValidIPFormat("192.168.1.x"))
        Assert.False(IPSupport.ValidIPFormat(Nothing))
        ' A malformed address converts to 0.
        Assert.Equal(0UI, IPSupport.IPStringToUInt32("1.2.3"))
    End Sub

    <Fact>
    Public Sub UInt32ValuesFollowAddressOrder()
        Assert.Equal(&HC0A8010AUI, IPSupport.IPStringToUInt32("192.168.1.10"))
        Assert.Equal("192.168.1.10", IPSupport.UInt32ToIPString(&HC0A8010AUI))
        Assert.Equal(&HC0A8010AUI, IPSupport.IPAddressToUInt32(IPAddress.Parse("192.168.1.10")))
    End Sub

    <Fact>
    Public Sub NetworkAndBroadcastOfAnAddressAndMask()
        Dim Addr As IPAddress = IPAddress.Parse("10.1.37.200")
        Dim Mask As IPAddress = IPAddress.Parse("255.255.240.0")
        ' The network is address AND mask: 37 (00100101) AND 240 (11110000) gives 32. The
        ' broadcast sets the host bits: 32 OR 15 gives 47, and 200 becomes 255.
        Assert.Equal("10.1.32.0", IPSupport.GetNetworkAddress(Addr, Mask).ToString)
        Assert.Equal("10.1.47.255", IPSupport.GetBroadcastAddress(Addr, Mask).ToString)
        ' An IPv6 address gives Nothing instead of a network.
        Assert.Null(IPSupport.GetNetworkAddress(IPAddress.IPv6Loopback, Mask))
    End Sub

    <Fact>
    Public Sub MaskStringToCIDRRejectsNonContiguousMasks()
        Assert.Equal(24, IPSupport.MaskStringToCIDR("255.255.255.0"))
        Assert.Equal(20, IPSupport.MaskStringToCIDR("255.255.240.0"))
        Assert.Equal(0, IPSupport.MaskStringToCIDR("0.0.0.0"))
        Assert.Equal(-1, IPSupport.MaskStringToCIDR("255.0.255.0"))
        Assert.Equal(-1, IPSupport.MaskStringToCIDR("255.255.x.0"))
    End Sub

    <Fact>
    Public Sub AllNetMasksRunFromSlash1ToSlash30()
        Dim Masks = IPSupport.GetAllNetMasks()
        ' There are 30 masks, /1 through /30. ToString writes the mask followed by its CIDR in the
        ' form "(/24)".
        Assert.Equal(30, Masks.Count)
        Dim M24 = Masks.Find(Function(m) m.CIDR = 24)
        Assert.Equal("255.255.255.0", M24.NetMask)
        Assert.Equal("255.255.255.0 (/24)", M24.ToString)
    End Sub

    <Fact>
    Public Sub IsSameSubnetComparesTheNetworkParts()
        ' Under /24 the third octet must match; /16 ignores it. An empty address is never on the
        ' same subnet.
        Assert.True(IPSupport.IsSameSubnet("192.168.1.10", "192.168.1.254", "255.255.255.0"))
        Assert.False(IPSupport.IsSameSubnet("192.168.1.10", "192.168.2.10", "255.255.255.0"))
        Assert.True(IPSupport.IsSameSubnet("192.168.1.10", "192.168.2.10", "255.255.0.0"))
        Assert.False(IPSupport.IsSameSubnet("192.168.1.10", "", "255.255.255.0"))
    End Sub

    <Fact>
    Public Sub ValidNetworkConfigChecksAddressMaskAndGateway()
        Dim Msg As String = ""
        ' An empty gateway is accepted, and Msg stays empty when the config is valid.
        Assert.True(IPSupport.ValidNetworkConfig("192.168.1.10", "255.255.255.0", "192.168.1.1", Msg))
        Assert.True(IPSupport.ValidNetworkConfig("192.168.1.10", "255.255.255.0", "", Msg))
        Assert.Equal("", Msg)
        ' Gateway on another subnet, address that is the broadcast address, bad mask.
        Assert.False(IPSupport.ValidNetworkConfig("192.168.1.10", "255.255.255.0", "192.168.2.1", Msg))
        Assert.NotEqual("", Msg)
        Assert.False(IPSupport.ValidNetworkConfig("192.168.1.255", "255.255.255.0", "", Msg))
        Assert.False(IPSupport.ValidNetworkConfig("192.168.1.10", "255.0.255.0", "", Msg))
    End Sub
End Class
