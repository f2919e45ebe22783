Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports CAPDebugger
Imports CAPDebugger.VIPComm
Imports Xunit

''' <summary>
''' Beacons in and SetDebugIP out, through clsUDPComm on 127.0.0.1. Needs an X display (DISPLAY set,
''' e.g. Xvfb): SendMessageToDevices pumps messages while it waits for the ACK.
''' </summary>
Public Class CommTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own comm object on its own
    ''' port.
    ''' </summary>
    Private ReadOnly m_Comm As New clsUDPComm
    Private ReadOnly m_Port As Integer

    Public Sub New()
        ErrorLog = New clsLogWriter
        ' Binding a probe socket to port 0 lets the system pick an unused UDP port. The probe is
        ' closed at once so clsUDPComm can bind the same number.
        m_Port = FreePort()
        Dim Warn As Boolean
        ' The Warn output is not checked; only the returned success is asserted.
        Assert.True(m_Comm.InitCommunications("", m_Port, Warn))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the comm object frees the port when the test ends.
        m_Comm.Dispose()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim Probe As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        FreePort = CType(Probe.Client.LocalEndPoint, IPEndPoint).Port
        Probe.Close()
    End Function

    ''' <summary>
    ''' Builds a datagram as a fixed 64-byte header plus data. The header text gets a null and is
    ''' padded with zero bytes to 64 bytes, since ReDim's upper bound 63 gives 64 elements. For
    ''' example, "493,0,0,128,0" is 13 characters, plus a null makes 14 bytes, then 50 zero bytes
    ''' follow. The data comes after it with its own null.
    ''' </summary>
    Private Shared Function Packet(Header As String, Data As String) As Byte()
        Dim Hdr As Byte() = Encoding.ASCII.GetBytes(Header & vbNullChar)
        ReDim Preserve Hdr(63)
        Return Hdr.Concat(Encoding.ASCII.GetBytes(Data & vbNullChar)).ToArray
    End Function

    <Fact>
    Public Sub BeaconOfAKnownTypeBecomesADeviceItem()
        Dim Info As New clsDeviceInfo
        Dim Items As New List(Of clsBeaconItem)
        ' Three beacons are sent but only two should get through the type filter, so the count
        ' starts at 2.
        Dim Arrived As New CountdownEvent(2)
        AddHandler m_Comm.BeaconPresent, Sub(s, e)
                                             Items.Add(e.BeaconItem)
                                             Arrived.Signal()
                                         End Sub
        ' The filter gets every known device type, so only the unknown type 99 is dropped.
        Assert.True(m_Comm.StartNetworkDiag(Info.GetAllDeviceTypes))

        Using Dev As New UdpClient
            ' Type 99 is not a known device type, so the filter drops that beacon. Type 5 (Tie Line)
            ' reports firmware 6, from which on it is a TB Gateway.
            For Each DevType As String In {"99", "34", "5"}
                Dim Data As String = "1,127.0.0.1,Lobby," & DevType & ",2,6,3,00:1a:2b:3c:4d:5e,1,0,B,255.0.0.0,0.0.0.0,4097,192.0.2.5,P2,192.0.2.7,12"
                Dim Bytes As Byte() = Packet("493,0,0,128,0", Data)
                ' All three go to the loopback port that clsUDPComm listens on.
                Dev.Send(Bytes, Bytes.Length, New IPEndPoint(IPAddress.Loopback, m_Port))
            Next
        End Using

        ' Waits up to 3 seconds for both accepted beacons to be raised.
        Assert.True(Arrived.Wait(3000))
        Assert.Equal(2, Items.Count)
        ' Items(0) is the type 34 beacon: type 99 was dropped, and the beacons are expected in
        ' send order over loopback.
        Dim Item As clsBeaconItem = Items(0)
        ' The colon-separated lower-case MAC in the beacon comes back as an upper-case,
        ' hyphen-separated key.
        Assert.Equal("00-1A-2B-3C-4D-5E", Item.ItemKey)
        Assert.Equal(BeaconCommTypes.Multicast, Item.CommType)
        Assert.Equal("127.0.0.1", Item.IPAddr)
        Assert.Equal("Lobby", Item.BoxName)
        Assert.Equal("192.0.2.7", Item.DebugIP)
        Assert.Equal(12, Item.SoftwareBuild)
        Assert.Equal("OW Spkr Plus IC", Info.GetDevTypeDesc(CType(Item.DevType, VoipDeviceInfo.DeviceEnums.DeviceTypes)))
        Assert.Equal("TB Gateway", Info.GetDevTypeDesc(CType(Items(1).DevType, VoipDeviceInfo.DeviceEnums.DeviceTypes)))
        ' A value with no description is shown as "Unknown Type " followed by its number.
        Assert.Equal("Unknown Type 99", Info.GetDevTypeDesc(CType(99, VoipDeviceInfo.DeviceEnums.DeviceTypes)))
    End Sub

    <Fact>
    Public Sub SetDebugIPSendsMacIPAndPortAndCountsTheAck()
        Dim Msg As New clsBoxMessage
        Msg.MacNum = "00-1A-2B-3C-4D-5E"
        Msg.IPAddr = "127.0.0.1"
        ' Undefined is refused, so only a real parameter can be stored.
        Assert.False(Msg.SetParameter(VIP_MSG_PARAMS.Undefined, "192.0.2.9"))
        Assert.True(Msg.SetParameter(VIP_MSG_PARAMS.DebugIP, "192.0.2.9"))

        Using Dev As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            ' The receive time-out keeps the device thread from blocking forever if nothing is
            ' sent.
            Dev.Client.ReceiveTimeout = 3000
            ' The message goes to RemotePort, so pointing it at this socket makes the test socket
            ' play the device.
            Msg.RemotePort = CType(Dev.Client.LocalEndPoint, IPEndPoint).Port
            Dim Received As Byte() = Nothing
            ' The device answers on the tool's debug port with an ACK carrying the call ID and MAC.
            Dim DevThread As New Thread(Sub()
                                            Dim From As New IPEndPoint(IPAddress.Any, 0)
                                            Received = Dev.Receive(From)
                                            ' The call ID is the third comma-separated field of
                                            ' the 64-byte header. It is echoed back so the ACK can
                                            ' be matched to this request.
                                            Dim CallID As String = Encoding.ASCII.GetString(Received, 0, 64).Split(","c)(2)
                                            Dim Ack As Byte() = Packet("492,0," & CallID & ",128,0", "00:1A:2B:3C:4D:5E")
                                            Dev.Send(Ack, Ack.Length, New IPEndPoint(IPAddress.Loopback, m_Port))
                                        End Sub)
            DevThread.Start()
            Dim Items As New Dictionary(Of String, clsBoxMessage) From {{Msg.MacNum, Msg}}

            ' Blocks until the ACK arrives or the wait ends; True means the send went through.
            Assert.True(m_Comm.SendMessageToDevices(VIP_MSG_TYPES.SetDebugIP, Items))
            DevThread.Join()
            Assert.StartsWith("11002,0,", Encoding.ASCII.GetString(Received, 0, 64))
            ' The hyphenated MacNum is sent in colon form, followed by the debug IP and the tool's
            ' own listening port, ending in a null.
            Assert.Equal("00:1A:2B:3C:4D:5E,192.0.2.9," & m_Port & vbNullChar, Encoding.ASCII.GetString(Received, 64, Received.Length - 64))
            ' Result is set only once an ACK with the matching call ID and MAC has been counted.
            Assert.True(Msg.Result)
        End Using
    End Sub

End Class
