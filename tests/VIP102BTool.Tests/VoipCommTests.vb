Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports VIP102BTool.VoipComm
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' The program's UDP communication (clsUDPComm) as the program joins it: the device information
''' and a copy of the default database are set up the way the start does, and the network settings
''' in that database point the scan and setup address at this test's own socket on 127.0.0.1,
''' which answers as a device would. The start's globals (modVIPTool.DEVINFO, dbAccess) are
''' shared with other test classes, so the classes that set them run on their own, one at a time,
''' after the tests that run in parallel.
''' </summary>
<Collection("Program globals")>
Public Class VoipCommTests
    Implements IDisposable

    ''' <summary>
    ''' The same device address in two spellings. The program keys devices by the dash form, so
    ''' Found is looked up with MAC_TOOL. Messages on the wire carry the colon form, so the scan
    ''' reply sends MAC_BOX and the expected Reset and Set IP messages are built with it.
    ''' </summary>
    Private Const MAC_TOOL As String = "00-1A-2B-3C-4D-5E"
    Private Const MAC_BOX As String = "00:1A:2B:3C:4D:5E"
    ''' <summary>
    ''' Each test instance gets its own temporary copy of the default database under a fresh GUID
    ''' name. This means no test sees another's network options, and Dispose deletes exactly this
    ''' file.
    ''' </summary>
    Private ReadOnly m_DbFile As String = Path.Combine(Path.GetTempPath(), "vipcomm_" & Guid.NewGuid().ToString("N") & ".db")
    ''' <summary>
    ''' Binding to loopback with port 0 lets the OS pick a free port. The constructor writes that
    ''' port into the network options, so the program's scan and setup messages arrive at this
    ''' socket.
    ''' </summary>
    Private ReadOnly m_Device As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
    ''' <summary>
    ''' This is the first device type number from 0 to 999 that DEVINFO accepts, found in the
    ''' constructor. The tests send and expect it as a real device's type.
    ''' </summary>
    Private ReadOnly m_DevType As Integer

    ''' <summary>
    ''' The order matters here. DEVINFO must be initialised before BaseAccess is built, because it
    ''' is passed in. InitDBPassword must succeed before DB_PASSWD is read to open the copied
    ''' database.
    ''' </summary>
    Public Sub New()
        Assert.True(modVIPTool.InitSysOptions())
        modVIPTool.DEVINFO = New DeviceInfo
        Assert.True(modVIPTool.DEVINFO.InitDeviceInfo())
        Assert.True(VoipShared.InitDBPassword())
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(VoipCommTests).Assembly.Location), "VIP102B_Default.db"), m_DbFile)
        modVIPTool.dbAccess = New BaseAccess(m_DbFile, VoipShared.DB_PASSWD, modVIPTool.DEVINFO, False)
        Assert.True(modVIPTool.dbAccess.Connect())

        ' The network options row is read from the copy, changed in memory and written back with
        ' NetOptions_Update. The clsUDPComm instances created later read these values.
        Dim NetOps As dbNetOption = Nothing
        Assert.True(modVIPTool.dbAccess.NetOptions_GetOptions(NetOps))
        NetOps.NetworkPort = CType(m_Device.Client.LocalEndPoint, IPEndPoint).Port
        NetOps.ControlAddress = "127.0.0.1"
        NetOps.MulticastScan = True
        Assert.True(modVIPTool.dbAccess.NetOptions_Update(NetOps))

        ' With a 5000 ms timeout, Receive throws if the program never sends. The device task then
        ' fails instead of blocking for good, and the failure shows up at Wait or Result in the
        ' test.
        m_Device.Client.ReceiveTimeout = 5000
        ' First throws InvalidOperationException if DEVINFO accepts none of the numbers 0 to 999.
        m_DevType = Enumerable.Range(0, 1000).First(Function(DevType) modVIPTool.DEVINFO.IsValidDevice(DevType))
    End Sub

    ''' <summary>
    ''' Resources are released in order: first the socket, then the database access. The global is
    ''' set to Nothing so later users do not touch a disposed object. ClearAllPools drops pooled
    ''' SQLite connections that could still hold the file open when it is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Device.Close()
        modVIPTool.dbAccess.Disconnect()
        modVIPTool.dbAccess.Dispose()
        modVIPTool.dbAccess = Nothing
        SQLiteConnection.ClearAllPools()
        File.Delete(m_DbFile)
    End Sub

    ''' <summary>
    ''' The device side of one command: reads it (unwrapping it with Key when one is given),
    ''' acknowledges it the same way and returns the clear message.
    ''' </summary>
    Private Function AnswerOneCommand(Key As String) As Task(Of Byte())
        ' This runs on a worker thread, so the test thread is free to make the program call that
        ' this code answers. Each test starts it before that call.
        Return Task.Run(Function()
                            Dim Remote As New IPEndPoint(IPAddress.Any, 0)
                            Dim Msg() As Byte = m_Device.Receive(Remote)
                            Dim Ack() As Byte
                            Using Crypto As New VoipEncryptor
                                ' An empty Key means a clear exchange. Key must not be Nothing,
                                ' because Key.Length would then throw.
                                If Key.Length > 0 Then
                                    Assert.True(VoipPacket.IsEncrypted(Msg))
                                    Assert.True(Crypto.Initialize(Key))
                                    Msg = Crypto.DecryptCtrl(Msg)
                                End If
                                Dim Cmd As VoipPacket = VoipPacket.Parse(Msg, Remote)
                                ' The acknowledgement echoes the command's CallID and its first
                                ' value. With a key it is encrypted the same way the command was.
                                Ack = VoipPacket.Build(VoipPacket.MSG_ACK, Cmd.CallID, 0, {Cmd.GetValue(0)})
                                If Key.Length > 0 Then Ack = Crypto.EncryptCtrl(Ack)
                            End Using
                            m_Device.Send(Ack, Ack.Length, Remote)
                            ' The returned bytes are the decrypted message even when the wire
                            ' carried an encrypted one. The tests can therefore compare them with
                            ' a message built in the clear.
                            Return Msg
                        End Function)
    End Function

    <Fact>
    Public Sub ScanAnsweredByADeviceReturnsTheParsedBox()
        Dim Statuses As New List(Of String)
        Dim Found As Dictionary(Of String, dbBox) = Nothing
        Dim Device As Task = Task.Run(Sub()
                                          Dim Remote As New IPEndPoint(IPAddress.Any, 0)
                                          Dim Scan As VoipPacket = VoipPacket.Parse(m_Device.Receive(Remote), Remote)
                                          Assert.Equal(VoipPacket.MSG_SCAN, Scan.PacketID)
                                          ' The reply sends the MAC in lower case with colons and
                                          ' the group as "AB12CD34". The asserts below expect the
                                          ' box under the dash key MAC_TOOL and EncryptGroup
                                          ' "ab12cd34", so the program converts both.
                                          Dim Reply() As Byte = VoipPacket.Build(VoipPacket.MSG_SCAN_REPLY, Scan.CallID, 0,
                                              {"127.0.0.1", "Lobby", CStr(m_DevType), "2", "6", "3", MAC_BOX.ToLower, "1", "0", "groupid=AB12CD34"})
                                          m_Device.Send(Reply, Reply.Length, Remote)
                                      End Sub)

        Using Comm As New clsUDPComm()
            AddHandler Comm.ScanStatusChanged, Sub(sender, e) Statuses.Add(e.ScanStatus)
            Assert.True(Comm.ScanForDevices(False, False, New HashSet(Of String)({MAC_TOOL}), Found))
        End Using
        ' Wait rethrows any assertion that failed inside the device task, such as a wrong
        ' PacketID.
        Device.Wait()

        Dim Box As dbBox = Found(MAC_TOOL)
        Assert.Equal("127.0.0.1", Box.IPAddr)
        Assert.Equal("Lobby", Box.BoxName)
        Assert.Equal(m_DevType, Box.DevType)
        Assert.Equal(6, Box.SoftwareMajor)
        Assert.Equal(3, Box.SoftwareMinor)
        Assert.Equal("ab12cd34", Box.EncryptGroup)
        ' Statuses collects every ScanStatusChanged text. Only the last one, which reports the
        ' count of devices found, is checked.
        Assert.Equal("Scan complete, 1 devices found", Statuses.Last)
    End Sub

    <Fact>
    Public Sub ResetWithAKeyGoesOutEncryptedAsTheResetMessage()
        ' A fresh random key is used each run. The device side is started with the same key before
        ' ResetDevice sends.
        Dim Key As String = VoipEncryptor.GenerateKeyFromRandom()
        Dim Device As Task(Of Byte()) = AnswerOneCommand(Key)

        Using Comm As New clsUDPComm()
            Assert.True(Comm.ResetDevice(MAC_TOOL, m_DevType, "127.0.0.1", Key, True))
        End Using

        ' The program chooses the CallID, so it is read back from the received message. The
        ' expected message is then built with it and compared byte for byte.
        Dim CallID As String = VoipPacket.Parse(Device.Result, Nothing).CallID
        Assert.Equal(VoipPacket.Build(VoipPacket.MSG_RESET, CallID, 0, {MAC_BOX, "1"}), Device.Result)
    End Sub

    <Fact>
    Public Sub SetIPWithoutAKeyGoesOutInTheClearAsTheSetIPMessage()
        ' Passing "" to both sides keeps the exchange in the clear, so the received bytes are the
        ' message exactly as sent.
        Dim Device As Task(Of Byte()) = AnswerOneCommand("")
        Dim Data As New IPDataItem With {.MacNum = MAC_TOOL, .DevType = m_DevType, .CurrentIP = "127.0.0.1", .DHCP = False,
            .IPAddr = "192.0.2.20", .NetMask = "255.255.255.0", .Gateway = "192.0.2.1", .DNS1 = "192.0.2.2", .DNS2 = ""}

        Using Comm As New clsUDPComm()
            Assert.True(Comm.SetDeviceIPData(Data, ""))
        End Using

        Dim CallID As String = VoipPacket.Parse(Device.Result, Nothing).CallID
        ' DHCP False goes out as "0", and the empty DNS2 stays as an empty last field.
        Assert.Equal(VoipPacket.Build(VoipPacket.MSG_SET_IPDATA, CallID, 0,
                     {MAC_BOX, "0", "192.0.2.20", "255.255.255.0", "192.0.2.1", "192.0.2.2", ""}), Device.Result)
    End Sub

End Class

''' <summary>
''' The collection name must match, character for character, the Collection attribute on each test
''' class that shares the program globals.
''' </summary>
<CollectionDefinition("Program globals", DisableParallelization:=True)>
Public Class ProgramGlobalsCollection
End Class
