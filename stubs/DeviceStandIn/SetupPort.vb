' Device stand-in (not part of the product): plays a hardware device of the suite on a loopback
' address so that the main program and CAPDebugger can be run without devices.
'
' SetupPort: the device's UDP setup port. It answers the tool's scan with a scan reply built from
' the device folder, acknowledges and records the setup commands (reset, network settings,
' password, date and time, syslog, test email, debug address), answers date/time and volume
' messages, and sends device beacons. Message framing is the one of the main program's
' VoipComm/VoipPacket.vb: a 64-byte ASCII header "ID,Version,CallID,Hop,Channel" ended by a null,
' then the comma-separated data ended by a null; trailing "name=value" fields are extensions.
' When standin.ini holds EncryptKey, the device only answers messages encrypted with that key
' (VoipEncryptor, linked from the main program) and encrypts what it sends.
' Besides its own address, each device listens on the loopback broadcast address 127.255.255.255
' (shared by all played devices), so a scan sent there finds every device, as a broadcast scan
' does on a network; answers always go out from the device's own address.

Public Class SetupPort
    Implements IDisposable

    'message IDs (VoipComm/VoipPacket.vb and CAPDebugger's VIPComm/clsUDPComm.vb)
    Private Const MSG_SCAN As String = "490"
    Private Const MSG_SCAN_REPLY As String = "491"
    Private Const MSG_ACK As String = "492"
    Private Const MSG_VIP_BEACON As String = "493"
    Private Const MSG_RESET As String = "495"
    Private Const MSG_SET_IPDATA As String = "496"
    Private Const MSG_SET_PASSWD As String = "497"
    Private Const MSG_GET_DATETIME As String = "500"
    Private Const MSG_SET_DATETIME As String = "501"
    Private Const MSG_NTP_SYNCH As String = "502"
    Private Const MSG_DATETIME_RESP As String = "503"
    Private Const MSG_VOL_ADJUST As String = "510"
    Private Const MSG_VOL_FINALIZE As String = "511"
    Private Const MSG_VOL_RESP As String = "512"
    Private Const MSG_SYSLOG_CLEAR As String = "520"
    Private Const MSG_SYSLOG_HISTORY As String = "521"
    Private Const MSG_TEST_EMAIL As String = "530"
    Private Const MSG_SET_DEBUG_IP As String = "11002"

    Private Const HEADER_SIZE As Integer = 64
    Private Const LOOPBACK_BROADCAST As String = "127.255.255.255"
    Private Const HOP_COUNTER As Integer = 128
    Private Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"
    Private Const DATETIME_OK As String = "0"
    'the password file the tool writes to the temp folder before MSG_SET_PASSWD
    Private Const PASSWORD_FILE As String = "/tmp/password.ini"
    'volume flags: 0 ignore, 1 absolute, 2 step; finalize: 1 save, 2 restore from file
    Private Const VOL_ABS As Integer = 1
    Private Const VOL_STEP As Integer = 2
    Private Const VOL_SAVE As Integer = 1
    Private Const VOL_RESTORE As Integer = 2
    Private Shared ReadOnly VOL_NAMES() As String = {"InputVol", "OutputVol", "PageVol", "ExtRecVol", "ExtXmtVol"}

    Private ReadOnly m_Device As StandInDevice
    Private ReadOnly m_Client As UdpClient
    Private ReadOnly m_BroadcastClient As UdpClient
    Private ReadOnly m_Crypto As VoipComm.VoipEncryptor = Nothing
    Private ReadOnly m_GroupID As String = ""
    Private ReadOnly m_Volumes As New Dictionary(Of Integer, Integer())
    Private m_DebugTarget As IPEndPoint = Nothing
    Private m_Closed As Boolean
    Private m_Receivers As New List(Of Thread)
    Private m_Beacons As Timer

    Public Sub New(ByVal Device As StandInDevice)
        m_Device = Device
        Dim Key As String = Device.GetValue("EncryptKey")
        If Key.Length > 0 Then
            m_Crypto = New VoipComm.VoipEncryptor
            If Not m_Crypto.Initialize(Key) Then Throw New ArgumentException("EncryptKey is not a valid key")
            m_GroupID = VoipComm.VoipEncryptor.GetGroupHexFromKey(Key).ToLowerInvariant
        End If
        m_Client = New UdpClient()
        'the tool's own monitors listen on the same port number on all addresses
        m_Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        m_Client.Client.Bind(New IPEndPoint(Program.LoopbackAddress(Device.IPAddr), Device.GetInt("SetupPort", 4097)))
        m_BroadcastClient = New UdpClient()
        m_BroadcastClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        m_BroadcastClient.Client.Bind(New IPEndPoint(IPAddress.Parse(LOOPBACK_BROADCAST), Device.GetInt("SetupPort", 4097)))
    End Sub

    Public Sub Start()
        For Each Client As UdpClient In {m_Client, m_BroadcastClient}
            Dim Listener As UdpClient = Client
            Dim Receiver As New Thread(Sub() ReceiveLoop(Listener)) With {.IsBackground = True, .Name = m_Device.Name & " setup"}
            m_Receivers.Add(Receiver)
            Receiver.Start()
        Next
        Dim Seconds As Integer = m_Device.GetInt("BeaconSeconds", 10)
        If Seconds > 0 Then m_Beacons = New Timer(AddressOf SendBeacons, Nothing, 1000, Seconds * 1000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Closed = True
        If m_Beacons IsNot Nothing Then m_Beacons.Dispose()
        m_Client.Close()
        m_BroadcastClient.Close()
    End Sub

#Region " Receive "

    Private Sub ReceiveLoop(ByVal Listener As UdpClient)
        Dim Remote As New IPEndPoint(IPAddress.Any, 0)
        Do Until m_Closed
            Try
                Dim Data() As Byte = Listener.Receive(Remote)
                HandleMessage(Data, New IPEndPoint(Remote.Address, Remote.Port))
            Catch ex As ObjectDisposedException
                Exit Do
            Catch ex As SocketException
                If m_Closed Then Exit Do
            Catch ex As Exception
                Console.WriteLine("[{0}] {1}", m_Device.Name, ex)
            End Try
        Loop
    End Sub

    Private Sub HandleMessage(ByVal Data() As Byte, ByVal Source As IPEndPoint)
        Dim Encrypted As Boolean = Encoding.ASCII.GetString(Data, 0, Math.Min(5, Data.Length)) = VoipComm.VoipEncryptor.ENCRYPT_MSG_ID & ","
        If Encrypted <> (m_Crypto IsNot Nothing) Then Exit Sub
        If Encrypted Then
            SyncLock m_Crypto
                Data = m_Crypto.DecryptCtrl(Data)
            End SyncLock
            If Data Is Nothing Then Exit Sub
        End If

        Dim Header() As String = Nothing
        Dim Values As List(Of String) = Nothing
        If Not ParsePacket(Data, Header, Values) Then Exit Sub
        Dim MsgID As String = Header(0).Trim
        Dim CallID As String = Header(2).Trim
        Dim Channel As Integer = CInt(Val(Header(4)))

        If MsgID = MSG_SCAN Then
            Send(MSG_SCAN_REPLY, CallID, 0, ScanReplyValues(), Source)
            Exit Sub
        End If

        'every other command names the device by its MAC first
        If Values.Count = 0 OrElse Not m_Device.SameMac(Values(0)) Then Exit Sub
        Select Case MsgID
            Case MSG_RESET
                m_Device.Log(String.Format("reset (defaults={0}) from {1}", ValueAt(Values, 1), Source))
                m_Device.Restarted()
                Ack(CallID, Source)
            Case MSG_SET_IPDATA
                m_Device.Log(String.Format("set IP: dhcp={0} ip={1} mask={2} gateway={3} dns1={4} dns2={5} from {6}",
                                           ValueAt(Values, 1), ValueAt(Values, 2), ValueAt(Values, 3), ValueAt(Values, 4),
                                           ValueAt(Values, 5), ValueAt(Values, 6), Source))
                Ack(CallID, Source)
            Case MSG_SET_PASSWD
                TakePasswordFile()
                Ack(CallID, Source)
            Case MSG_SYSLOG_CLEAR
                m_Device.Log("syslog clear from " & Source.ToString)
                Ack(CallID, Source)
            Case MSG_SYSLOG_HISTORY
                m_Device.Log(String.Format("syslog history to {0} from {1}", ValueAt(Values, 1), Source))
                Ack(CallID, Source)
            Case MSG_TEST_EMAIL
                m_Device.Log("test email from " & Source.ToString)
                Ack(CallID, Source)
            Case MSG_SET_DEBUG_IP
                SetDebugTarget(ValueAt(Values, 1), CInt(Val(ValueAt(Values, 2))), Source)
                Ack(CallID, DebugAckTarget(ValueAt(Values, 1), CInt(Val(ValueAt(Values, 2))), Source))
            Case MSG_GET_DATETIME
                SendDateTime(CallID, Source)
            Case MSG_SET_DATETIME
                Dim NewTime As Date
                If Date.TryParseExact(ValueAt(Values, 1), DATE_FORMAT, Globalization.CultureInfo.InvariantCulture,
                                      Globalization.DateTimeStyles.None, NewTime) Then
                    m_Device.SetValue("ClockOffset", CStr(CLng((NewTime - Date.Now).TotalSeconds)))
                End If
                m_Device.Log(String.Format("set date/time {0} from {1}", ValueAt(Values, 1), Source))
                SendDateTime(CallID, Source)
            Case MSG_NTP_SYNCH
                m_Device.SetValue("ClockOffset", "0")
                m_Device.Log("time server synch from " & Source.ToString)
                SendDateTime(CallID, Source)
            Case MSG_VOL_ADJUST
                AdjustVolumes(Values, Channel, CallID, Source)
            Case MSG_VOL_FINALIZE
                FinalizeVolumes(Values, Channel, CallID, Source)
        End Select
    End Sub

    ''' <summary>
    ''' Splits a clear packet into its header fields (at least five) and data fields, the
    ''' trailing "name=value" extension fields left out.
    ''' </summary>
    Private Shared Function ParsePacket(ByVal Data() As Byte, ByRef Header() As String, ByRef Values As List(Of String)) As Boolean
        If Data Is Nothing OrElse Data.Length = 0 Then Return False
        Dim HdrText As String = Encoding.ASCII.GetString(Data, 0, Math.Min(HEADER_SIZE, Data.Length))
        If HdrText.IndexOf(vbNullChar) >= 0 Then HdrText = HdrText.Substring(0, HdrText.IndexOf(vbNullChar))
        Header = HdrText.Split(","c)
        If Header.Length < 5 Then Return False
        Values = New List(Of String)
        If Data.Length > HEADER_SIZE Then
            Dim DataText As String = Encoding.ASCII.GetString(Data, HEADER_SIZE, Data.Length - HEADER_SIZE)
            If DataText.IndexOf(vbNullChar) >= 0 Then DataText = DataText.Substring(0, DataText.IndexOf(vbNullChar))
            If DataText.Length > 0 Then Values.AddRange(DataText.Split(","c).Select(Function(Item) Item.Trim))
        End If
        Return True
    End Function

    Private Shared Function ValueAt(ByVal Values As List(Of String), ByVal Index As Integer) As String
        Return If(Index < Values.Count, Values(Index), "")
    End Function

#End Region

#Region " Send "

    Private Function BuildPacket(ByVal MsgID As String, ByVal CallID As String, ByVal Channel As Integer, ByVal Values As IEnumerable(Of String)) As Byte()
        Dim Hdr() As Byte = Encoding.ASCII.GetBytes(String.Format("{0},0,{1},{2},{3}", MsgID, If(String.IsNullOrEmpty(CallID), "0", CallID), HOP_COUNTER, Channel) & vbNullChar)
        ReDim Preserve Hdr(HEADER_SIZE - 1)
        Dim Body() As Byte = Encoding.ASCII.GetBytes(String.Join(",", Values) & vbNullChar)
        Dim Packet(HEADER_SIZE + Body.Length - 1) As Byte
        Array.Copy(Hdr, Packet, HEADER_SIZE)
        Array.Copy(Body, 0, Packet, HEADER_SIZE, Body.Length)
        If m_Crypto IsNot Nothing Then
            SyncLock m_Crypto
                Packet = m_Crypto.EncryptCtrl(Packet)
            End SyncLock
        End If
        Return Packet
    End Function

    ''' <summary>
    ''' Sends only to loopback addresses: the stand-in never reaches another machine.
    ''' </summary>
    Private Sub Send(ByVal MsgID As String, ByVal CallID As String, ByVal Channel As Integer, ByVal Values As IEnumerable(Of String), ByVal Dest As IPEndPoint)
        If Dest Is Nothing OrElse Not IPAddress.IsLoopback(Dest.Address) Then Exit Sub
        Try
            Dim Packet() As Byte = BuildPacket(MsgID, CallID, Channel, Values)
            If Packet IsNot Nothing Then m_Client.Send(Packet, Packet.Length, Dest)
        Catch ex As Exception
            If Not m_Closed Then Console.WriteLine("[{0}] send to {1} failed: {2}", m_Device.Name, Dest, ex.Message)
        End Try
    End Sub

    Private Sub Ack(ByVal CallID As String, ByVal Dest As IPEndPoint)
        Send(MSG_ACK, CallID, 0, {m_Device.MacNum}, Dest)
    End Sub

    ''' <summary>
    ''' Fields of DiscoveryHelper.GetScanReplyInfo: IP, name, type, channels, software major and
    ''' minor, MAC, scan tool major and minor, startup revision, platform revision, software build,
    ''' platform tag, one-way flag; the encryption group as "groupid=".
    ''' </summary>
    Private Function ScanReplyValues() As List(Of String)
        Dim Values As New List(Of String) From {
            m_Device.IPAddr, m_Device.BoxName, m_Device.GetValue("DevType"), m_Device.GetValue("Channels", "1"),
            m_Device.GetValue("SoftwareMajor"), m_Device.GetValue("SoftwareMinor"), m_Device.MacNum,
            m_Device.GetValue("ToolVersMajor"), m_Device.GetValue("ToolVersMinor"), m_Device.GetValue("RevString"),
            m_Device.GetValue("PlatformRev"), m_Device.GetValue("SoftwareBuild", "0"), m_Device.GetValue("PlatformTag"),
            m_Device.GetValue("OneWayFlag", "0")}
        If m_GroupID.Length > 0 Then Values.Add("groupid=" & m_GroupID)
        Return Values
    End Function

    ''' <summary>
    ''' Fields of DiscoveryHelper.GetDeviceBeaconInfo: comm type, IP, name, type, channels, software
    ''' major and minor, MAC, scan tool major and minor, startup revision, mask, gateway, setup
    ''' port, setup multicast address, platform revision, debug address, software build, platform
    ''' tag, one-way flag; the encryption group as "groupid=".
    ''' </summary>
    Private Function BeaconValues() As List(Of String)
        Dim Values As New List(Of String) From {
            m_Device.GetValue("BeaconCommType", "1"), m_Device.IPAddr, m_Device.BoxName, m_Device.GetValue("DevType"),
            m_Device.GetValue("Channels", "1"), m_Device.GetValue("SoftwareMajor"), m_Device.GetValue("SoftwareMinor"),
            m_Device.MacNum, m_Device.GetValue("ToolVersMajor"), m_Device.GetValue("ToolVersMinor"),
            m_Device.GetValue("RevString"), m_Device.GetValue("NetMask"), m_Device.GetValue("Gateway"),
            m_Device.GetValue("SetupPort", "4097"), m_Device.GetValue("SetupMcast"), m_Device.GetValue("PlatformRev"),
            m_Device.GetValue("DebugIP"), m_Device.GetValue("SoftwareBuild", "0"), m_Device.GetValue("PlatformTag"),
            m_Device.GetValue("OneWayFlag", "0")}
        If m_GroupID.Length > 0 Then Values.Add("groupid=" & m_GroupID)
        Return Values
    End Function

    ''' <summary>
    ''' Sends a beacon to each "address:port" of BeaconTargets and to the debug address a
    ''' debugger set.
    ''' </summary>
    Private Sub SendBeacons(ByVal State As Object)
        Try
            Dim Targets As New List(Of IPEndPoint)
            For Each Item As String In m_Device.GetValue("BeaconTargets").Split(New Char() {","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim Target As IPEndPoint = ParseEndPoint(Item)
                If Target IsNot Nothing Then Targets.Add(Target)
            Next
            If m_DebugTarget IsNot Nothing Then Targets.Add(m_DebugTarget)
            Dim Values As List(Of String) = BeaconValues()
            For Each Target As IPEndPoint In Targets
                Send(MSG_VIP_BEACON, "0", 0, Values, Target)
            Next
        Catch ex As Exception
            If Not m_Closed Then Console.WriteLine("[{0}] beacon: {1}", m_Device.Name, ex.Message)
        End Try
    End Sub

    Private Shared Function ParseEndPoint(ByVal Text As String) As IPEndPoint
        Dim Addr As IPAddress = Nothing
        Dim Port As Integer
        Dim Colon As Integer = Text.LastIndexOf(":"c)
        If Colon > 0 AndAlso IPAddress.TryParse(Text.Substring(0, Colon), Addr) AndAlso Integer.TryParse(Text.Substring(Colon + 1), Port) Then
            Return New IPEndPoint(Addr, Port)
        End If
        Return Nothing
    End Function

#End Region

#Region " Commands "

    ''' <summary>
    ''' Takes up the password file the tool wrote to the temp folder (plain or $1$ crypt).
    ''' </summary>
    Private Sub TakePasswordFile()
        Dim FilePath As String = m_Device.LocalPath(PASSWORD_FILE)
        If File.Exists(FilePath) Then
            m_Device.TakePassword(File.ReadAllText(FilePath))
            m_Device.Log("set password: taken from " & PASSWORD_FILE)
        Else
            m_Device.Log("set password: " & PASSWORD_FILE & " missing, password unchanged")
        End If
    End Sub

    Private Sub SetDebugTarget(ByVal DebugIP As String, ByVal Port As Integer, ByVal Source As IPEndPoint)
        Dim Addr As IPAddress = Nothing
        If IPAddress.TryParse(DebugIP, Addr) AndAlso Port > 0 Then
            m_DebugTarget = New IPEndPoint(Addr, Port)
            m_Device.SetValue("DebugIP", DebugIP)
        End If
        m_Device.Log(String.Format("set debug IP {0} port {1} from {2}", DebugIP, Port, Source))
    End Sub

    ''' <summary>
    ''' CAPDebugger reads the acknowledgement of its debug address on its debug socket: the
    ''' address and port the message names. The sender's address stands in for a debug address
    ''' that Send does not reach (0.0.0.0 of a clear, or this machine's network address).
    ''' </summary>
    Private Shared Function DebugAckTarget(ByVal DebugIP As String, ByVal Port As Integer, ByVal Source As IPEndPoint) As IPEndPoint
        Dim Addr As IPAddress = Nothing
        If Not IPAddress.TryParse(DebugIP, Addr) OrElse Not IPAddress.IsLoopback(Addr) Then Addr = Source.Address
        Return New IPEndPoint(Addr, If(Port > 0, Port, Source.Port))
    End Function

    ''' <summary>
    ''' Data: MAC, error flag, local date and time (with the offset a set date/time left).
    ''' </summary>
    Private Sub SendDateTime(ByVal CallID As String, ByVal Dest As IPEndPoint)
        Dim Now As Date = Date.Now.AddSeconds(m_Device.GetInt("ClockOffset", 0))
        Send(MSG_DATETIME_RESP, CallID, 0, {m_Device.MacNum, DATETIME_OK, Now.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)}, Dest)
    End Sub

    ''' <summary>
    ''' The five volumes of a channel (input, output, page, external receive, external transmit),
    ''' from standin.ini ("InputVol1=") or the device default of 5.
    ''' </summary>
    Private Function ChannelVolumes(ByVal Channel As Integer, ByVal FromFile As Boolean) As Integer()
        SyncLock m_Volumes
            If FromFile OrElse Not m_Volumes.ContainsKey(Channel) Then
                m_Volumes(Channel) = VOL_NAMES.Select(Function(Key) m_Device.GetInt(Key & Channel, 5)).ToArray
            End If
            Return m_Volumes(Channel)
        End SyncLock
    End Function

    ''' <summary>
    ''' Data: MAC, message ID, channel, then flag and value for input, output, page, external
    ''' receive and external transmit volume. Answers with the volumes now in use.
    ''' </summary>
    Private Sub AdjustVolumes(ByVal Values As List(Of String), ByVal Channel As Integer, ByVal CallID As String, ByVal Source As IPEndPoint)
        Dim Vols() As Integer = ChannelVolumes(Channel, False)
        SyncLock m_Volumes
            For Index As Integer = 0 To VOL_NAMES.Length - 1
                Dim Flag As Integer = CInt(Val(ValueAt(Values, 3 + Index * 2)))
                Dim Amount As Integer = CInt(Val(ValueAt(Values, 4 + Index * 2)))
                If Flag = VOL_ABS Then Vols(Index) = Amount
                If Flag = VOL_STEP Then Vols(Index) += Amount
            Next
        End SyncLock
        m_Device.Log(String.Format("volume channel {0}: {1} from {2}", Channel, String.Join(",", Vols), Source))
        SendVolumes(ValueAt(Values, 1), Channel, CallID, Source)
    End Sub

    ''' <summary>
    ''' Data: MAC, message ID, channel, finalize flag (save to file, or restore from file).
    ''' </summary>
    Private Sub FinalizeVolumes(ByVal Values As List(Of String), ByVal Channel As Integer, ByVal CallID As String, ByVal Source As IPEndPoint)
        Dim Flag As Integer = CInt(Val(ValueAt(Values, 3)))
        If Flag = VOL_SAVE Then
            Dim Vols() As Integer = ChannelVolumes(Channel, False)
            For Index As Integer = 0 To VOL_NAMES.Length - 1
                m_Device.SetValue(VOL_NAMES(Index) & Channel, CStr(Vols(Index)))
            Next
        ElseIf Flag = VOL_RESTORE Then
            ChannelVolumes(Channel, True)
        End If
        m_Device.Log(String.Format("volume finalize channel {0} flag {1} from {2}", Channel, Flag, Source))
        SendVolumes(ValueAt(Values, 1), Channel, CallID, Source)
    End Sub

    ''' <summary>
    ''' Data: MAC, message ID, channel, input, output, page, external receive and external
    ''' transmit volume, page volume flag, external volumes flag.
    ''' </summary>
    Private Sub SendVolumes(ByVal MsgID As String, ByVal Channel As Integer, ByVal CallID As String, ByVal Dest As IPEndPoint)
        Dim Vols() As Integer = ChannelVolumes(Channel, False)
        Dim Values As New List(Of String) From {m_Device.MacNum, MsgID, CStr(Channel)}
        Values.AddRange(Vols.Select(Function(Vol) CStr(Vol)))
        Values.Add(m_Device.GetValue("HasPageVol", "1"))
        Values.Add(m_Device.GetValue("HasExtVols", "0"))
        Send(MSG_VOL_RESP, CallID, Channel, Values, Dest)
    End Sub

#End Region

End Class
