Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports VoipDataAccess.DataItems

Namespace VoipComm

''' <summary>
''' Error flag a device returns in its date/time response.
''' </summary>
Friend Enum eResponseErrors
    NO_ERROR = DateTimeResponseArgs.OK_FLAG
End Enum

''' <summary>
''' UDP communication with the devices: scans, beacons, paging and network monitors, and the
''' setup commands (reset, network settings, password, date and time, volume, syslog, email).
''' Commands go out, and their replies come back, on one socket bound to a free local port; the
''' monitors listen on the setup, debug, custom or paging addresses from the tool's network
''' settings. Messages to a device are encrypted with its key when one is given, and encrypted
''' replies are read with the keys this object was given (or has since used).
''' Events are raised on the receiving thread, so form handlers must marshal.
''' </summary>
Friend Class clsUDPComm
    Implements IDisposable

#Region "Events"
    Public Event ScanStatusChanged(ByVal sender As Object, ByVal e As ScanEventArgs)
    Public Event BeaconPresent(ByVal sender As Object, ByVal e As BeaconEventArgs)
    Public Event PageMsgReceived(ByVal sender As Object, ByVal e As PageEventArgs)
    Public Event GotDateTimeResponse(ByVal sender As Object, ByVal e As DateTimeResponseArgs)
    Public Event VolumeAdjusted(ByVal sender As Object, ByVal e As VolRespEventArgs)
#End Region

#Region "Constants"
    Private Const STOP_TIMEOUT As Integer = 1000
    Private Const ACK_TIMEOUT As Integer = 2000
    Private Const CMD_ATTEMPTS As Integer = 2
    Private Const SCAN_PASSES As Integer = 3
    Private Const SCAN_PASS_MS As Integer = 1000
    Private Const SCAN_FINAL_MS As Integer = 2000
    Private Const RESPONSE_POLL_MS As Integer = 20
    Private Const PACKETS_PER_PAUSE As Integer = 16
#End Region

#Region "Variables"
    Private m_Disposed As Boolean
    Private m_Crypto As New EncryptionManager
    Private m_KnownKeys As New List(Of String)
    Private m_NetOps As dbNetOption = Nothing

    Private m_CmdReceiver As clsReceiver = Nothing
    Private m_Listeners As New List(Of clsReceiver)
    Private ReadOnly m_SocketLock As New Object
    Private ReadOnly m_CommandLock As New Object

    Private m_RespTypes As New HashSet(Of String)
    Private m_RespQueue As New Queue(Of VoipPacket)
    Private ReadOnly m_RespLock As New Object
    Private m_RespSignal As New AutoResetEvent(False)

    Private m_ScanStop As Boolean
    Private m_BufferData As Boolean
    Private m_BeaconsActive As Boolean
    Private m_PagingActive As Boolean
    Private m_DateTimeActive As Boolean
    Private m_VolumeActive As Boolean

    Private Shared ReadOnly s_RandLock As New Object
    Private Shared s_Rand As New Random
#End Region

#Region "Constructors and Destructor"
    Public Sub New()
        MyClass.New(New List(Of String))
    End Sub

    Public Sub New(ByVal EncryptKey As String)
        MyClass.New(New List(Of String)({EncryptKey}))
    End Sub

    ''' <summary>
    ''' Blank keys are left out; the rest decrypt replies and are used for encrypted scans.
    ''' </summary>
    Public Sub New(ByVal EncryptKeys As List(Of String))
        Try
            If EncryptKeys IsNot Nothing Then
                For Each sKey As String In EncryptKeys
                    AddKnownKey(sKey)
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not m_Disposed Then
                m_Disposed = True
                CloseCommunications()
                SyncLock m_Crypto
                    m_Crypto.Dispose()
                End SyncLock
                m_RespSignal.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' While False, volume responses are dropped.
    ''' </summary>
    Public Property BufferData As Boolean
        Get
            Return m_BufferData
        End Get
        Set(ByVal value As Boolean)
            m_BufferData = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' A random call ID from 1 to Integer.MaxValue - 1; "0" would match any reply.
    ''' </summary>
    Public Function ComputeCallID() As String
        SyncLock s_RandLock
            Return CStr(s_Rand.Next(1, Integer.MaxValue))
        End SyncLock
    End Function

    ''' <summary>
    ''' A random volume message ID greater than 0.
    ''' </summary>
    Public Function ComputeMsgID() As Integer
        SyncLock s_RandLock
            Return s_Rand.Next(1, Short.MaxValue)
        End SyncLock
    End Function

    ''' <summary>
    ''' Stops listening and closes every socket. The object can be started again afterwards.
    ''' </summary>
    Public Sub CloseCommunications()
        Dim Receivers As New List(Of clsReceiver)

        Try
            m_ScanStop = True
            m_BeaconsActive = False
            m_PagingActive = False
            m_DateTimeActive = False
            m_VolumeActive = False
            m_BufferData = False

            SyncLock m_SocketLock
                Receivers.AddRange(m_Listeners)
                m_Listeners.Clear()
                If m_CmdReceiver IsNot Nothing Then Receivers.Add(m_CmdReceiver)
                m_CmdReceiver = Nothing
            End SyncLock

            For Each Receiver As clsReceiver In Receivers
                Receiver.Close()
            Next

            SyncLock m_RespLock
                m_RespTypes.Clear()
                m_RespQueue.Clear()
            End SyncLock
        Catch ex As Exception
            If Not m_Disposed Then Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the addresses and ports the monitors listen on.
    ''' </summary>
    Public Function GetClientAddresses() As List(Of SocketAddress)
        Dim Result As New List(Of SocketAddress)
        SyncLock m_SocketLock
            For Each Receiver As clsReceiver In m_Listeners
                Result.Add(New SocketAddress With {.MultiAddress = Receiver.MultiAddress, .NetworkPort = Receiver.Port})
            Next
        End SyncLock
        Return Result
    End Function

    ''' <summary>
    ''' Listens for device and tool beacons (BeaconPresent) on the setup address, the debug
    ''' address, both, or the custom address and port. InitErrors is set when one of them could not
    ''' be opened or joined; the result is True when at least one listens.
    ''' </summary>
    Public Function StartNetworkDiag(ByRef InitErrors As Boolean, ByVal DiagType As CommEnums.NetDiagTypes,
                                     ByVal CustomAddress As String, ByVal CustomPort As Integer) As Boolean
        Dim AnyOK As Boolean
        Dim Targets As New List(Of SocketAddress)
        Dim NetOps As dbNetOption

        Try
            InitErrors = False
            If DiagType = CommEnums.NetDiagTypes.MonitorCustom Then
                Targets.Add(New SocketAddress With {.MultiAddress = CustomAddress, .NetworkPort = CustomPort})
            Else
                NetOps = GetNetOptions()
                If NetOps Is Nothing Then
                    InitErrors = True
                Else
                    If DiagType = CommEnums.NetDiagTypes.MonitorSetup Or DiagType = CommEnums.NetDiagTypes.MonitorBoth Then
                        Targets.Add(New SocketAddress With {.MultiAddress = NetOps.ControlAddress, .NetworkPort = NetOps.NetworkPort})
                    End If
                    If DiagType = CommEnums.NetDiagTypes.MonitorDebug Or DiagType = CommEnums.NetDiagTypes.MonitorBoth Then
                        Targets.Add(New SocketAddress With {.MultiAddress = NetOps.DebugMcast, .NetworkPort = NetOps.DebugPort})
                    End If
                End If
            End If

            m_BeaconsActive = True
            For Each Target As SocketAddress In Targets
                If OpenListener(Target.MultiAddress, Target.NetworkPort, InitErrors) Then
                    AnyOK = True
                Else
                    InitErrors = True
                End If
            Next

            'the tool beacon goes out on the command socket
            If AnyOK AndAlso Not OpenCommandClient() Then InitErrors = True
            If Not AnyOK Then m_BeaconsActive = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            InitErrors = True
        End Try

        Return AnyOK
    End Function

    ''' <summary>
    ''' Listens for paging control messages (PageMsgReceived) on the given address and port.
    ''' InitErrors is set when the port opened but the multicast group could not be joined.
    ''' </summary>
    Public Function StartPagingDiag(ByRef InitErrors As Boolean, ByVal ControlAddr As String, ByVal ControlPort As Integer) As Boolean
        Dim Result As Boolean

        Try
            InitErrors = False
            m_PagingActive = True
            Result = OpenListener(ControlAddr, ControlPort, InitErrors)
            If Not Result Then m_PagingActive = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Opens the command socket and accepts date/time responses (GotDateTimeResponse).
    ''' InitBlocked is set when the socket cannot be opened.
    ''' </summary>
    Public Function StartDateTimeCommands(ByRef InitBlocked As Boolean) As Boolean
        InitBlocked = Not OpenCommandClient()
        m_DateTimeActive = Not InitBlocked
        Return m_DateTimeActive
    End Function

    ''' <summary>
    ''' Opens the command socket and accepts volume responses (VolumeAdjusted, while BufferData
    ''' is True). InitBlocked is set when the socket cannot be opened.
    ''' </summary>
    Public Function StartVolumeCommands(ByRef InitBlocked As Boolean) As Boolean
        InitBlocked = Not OpenCommandClient()
        m_VolumeActive = Not InitBlocked
        Return m_VolumeActive
    End Function

    ''' <summary>
    ''' Sends a tool beacon to the beacon's setup address (multicast) or as a broadcast, both on
    ''' the beacon's setup port.
    ''' </summary>
    Public Function SendToolBeacon(ByVal ToolItem As DiscoveryInfo) As Boolean
        Dim Values As New List(Of String)
        Dim Dest As IPAddress = Nothing

        Try
            If (ToolItem IsNot Nothing) AndAlso (ToolItem.SetupPort > 0) AndAlso OpenCommandClient() Then
                If ToolItem.CommType = CommEnums.BeaconCommTypes.Multicast Then
                    If Not IPAddress.TryParse(ToolItem.SetupMcast, Dest) Then Return False
                Else
                    Dest = IPAddress.Broadcast
                End If
                Values.Add(CStr(CInt(ToolItem.CommType)))
                Values.Add(ToolItem.IPAddr)
                Values.Add(ToolItem.BoxName)
                Values.Add(CStr(ToolItem.SoftwareMajor))
                Values.Add(CStr(ToolItem.SoftwareMinor))
                Values.Add(ToolItem.RevString)
                Values.Add(CStr(ToolItem.SetupPort))
                Values.Add(ToolItem.SetupMcast)
                Return SendPacket(VoipPacket.Build(VoipPacket.MSG_TOOL_BEACON, VoipPacket.DEF_CALL_ID, 0, Values),
                                  New IPEndPoint(Dest, ToolItem.SetupPort))
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Sends a scan request, in the clear and once with every known key, to the scan address
    ''' (multicast, or broadcast when multicast scans are off) and to each address of the subnets
    ''' set up for scanning, three times, and collects the replies. With ScanAll, every device
    ''' that answers and is not in MacList is returned; otherwise only the devices in MacList,
    ''' and the scan ends as soon as all of them answered. FoundBoxes is keyed by MAC. Returns
    ''' False when the scan could not be made or was stopped.
    ''' </summary>
    Public Function ScanForDevices(ByVal UseSecureComm As Boolean, ByVal ScanAll As Boolean, ByVal MacList As HashSet(Of String),
                                   ByRef FoundBoxes As Dictionary(Of String, dbBox)) As Boolean
        Dim Result As Boolean
        Dim CallID As String
        Dim Targets As List(Of IPEndPoint)
        Dim ScanPackets As New List(Of Byte())
        Dim Values As New List(Of String)
        Dim Wanted As New HashSet(Of String)
        Dim Found As New Dictionary(Of String, dbBox)
        Dim NumSent As Integer

        Try
            m_ScanStop = False
            If MacList IsNot Nothing Then
                For Each MacNum As String In MacList
                    Wanted.Add(FixMacForTool(Trim(MacNum)))
                Next
            End If

            Targets = GetScanTargets()
            If (Targets.Count > 0) AndAlso OpenCommandClient() Then
                Result = True
                CallID = ComputeCallID()
                If WhoAmIVers IsNot Nothing Then
                    Values.Add(CStr(WhoAmIVers.Major))
                    Values.Add(CStr(WhoAmIVers.Minor))
                End If
                ScanPackets.Add(VoipPacket.Build(VoipPacket.MSG_SCAN, CallID, 0, Values))
                SyncLock m_KnownKeys
                    For Each sKey As String In m_KnownKeys
                        Dim Encrypted() As Byte = EncryptPacket(sKey, ScanPackets(0))
                        If Encrypted IsNot Nothing Then ScanPackets.Add(Encrypted)
                    Next
                End SyncLock

                AddResponseType(VoipPacket.MSG_SCAN_REPLY)
                For Pass As Integer = 1 To SCAN_PASSES
                    If m_ScanStop Then Exit For
                    RaiseEvent ScanStatusChanged(Me, New ScanEventArgs(String.Format("Scanning for devices (pass {0} of {1}), {2} found...", Pass, SCAN_PASSES, Found.Count)))
                    For Each Target As IPEndPoint In Targets
                        If m_ScanStop Then Exit For
                        For Each Packet As Byte() In ScanPackets
                            SendPacket(Packet, Target)
                            NumSent += 1
                            If NumSent Mod PACKETS_PER_PAUSE = 0 Then Thread.Sleep(1)
                        Next
                    Next
                    CollectScanReplies(CallID, SCAN_PASS_MS, UseSecureComm, ScanAll, Wanted, Found)
                    If (Not ScanAll) AndAlso (Found.Count >= Wanted.Count) Then Exit For
                Next
                If Not m_ScanStop AndAlso (ScanAll OrElse Found.Count < Wanted.Count) Then
                    CollectScanReplies(CallID, SCAN_FINAL_MS, UseSecureComm, ScanAll, Wanted, Found)
                End If
                RemoveResponseType(VoipPacket.MSG_SCAN_REPLY)

                If m_ScanStop Then
                    Result = False
                    RaiseEvent ScanStatusChanged(Me, New ScanEventArgs(String.Format("Scan stopped, {0} devices found", Found.Count)))
                Else
                    RaiseEvent ScanStatusChanged(Me, New ScanEventArgs(String.Format("Scan complete, {0} devices found", Found.Count)))
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        Finally
            FoundBoxes = Found
        End Try

        Return Result
    End Function

    Public Sub StopActiveScan()
        m_ScanStop = True
    End Sub

    ''' <summary>
    ''' Tells the device to restart; True once it acknowledged.
    ''' </summary>
    Public Function ResetDevice(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                ByVal EncryptKey As String, ByVal ResetDefaults As Boolean) As Boolean
        Return SendCommand(VoipPacket.MSG_RESET, MacNum, DevType, IPAddr, EncryptKey, 0,
                           {FixMacForBox(MacNum), BoolToString(ResetDefaults)}, True)
    End Function

    ''' <summary>
    ''' Sends the network settings (DHCP, address, mask, gateway, DNS) to the device at its
    ''' current address; True once it acknowledged.
    ''' </summary>
    Public Function SetDeviceIPData(ByVal DataItem As IPDataItem, ByVal EncryptKey As String) As Boolean
        If DataItem Is Nothing Then Return False
        With DataItem
            Return SendCommand(VoipPacket.MSG_SET_IPDATA, .MacNum, .DevType, .CurrentIP, EncryptKey, 0,
                               {FixMacForBox(.MacNum), BoolToString(.DHCP), .IPAddr, .NetMask, .Gateway, .DNS1, .DNS2}, True)
        End With
    End Function

    ''' <summary>
    ''' Tells the device to take up the password file written to it; True once it acknowledged.
    ''' </summary>
    Public Function SetDevicePassword(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                      ByVal EncryptKey As String) As Boolean
        Return SendCommand(VoipPacket.MSG_SET_PASSWD, MacNum, DevType, IPAddr, EncryptKey, 0, {FixMacForBox(MacNum)}, True)
    End Function

    Public Function SendSyslogClear(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                    ByVal EncryptKey As String) As Boolean
        Return SendCommand(VoipPacket.MSG_SYSLOG_CLEAR, MacNum, DevType, IPAddr, EncryptKey, 0, {FixMacForBox(MacNum)}, True)
    End Function

    ''' <summary>
    ''' Asks the device to send its syslog history to DestAddr.
    ''' </summary>
    Public Function SendSyslogHistory(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                      ByVal EncryptKey As String, ByVal DestAddr As String) As Boolean
        Return SendCommand(VoipPacket.MSG_SYSLOG_HISTORY, MacNum, DevType, IPAddr, EncryptKey, 0,
                           {FixMacForBox(MacNum), DestAddr}, True)
    End Function

    Public Function SendTestEmail(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                  ByVal EncryptKey As String) As Boolean
        Return SendCommand(VoipPacket.MSG_TEST_EMAIL, MacNum, DevType, IPAddr, EncryptKey, 0, {FixMacForBox(MacNum)}, True)
    End Function

    ''' <summary>
    ''' Asks for the device's date and time; the answer comes as GotDateTimeResponse.
    ''' </summary>
    Public Function SendGetDateTime(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                    ByVal EncryptKey As String) As Boolean
        Return SendCommand(VoipPacket.MSG_GET_DATETIME, MacNum, DevType, IPAddr, EncryptKey, 0, {FixMacForBox(MacNum)}, False)
    End Function

    ''' <summary>
    ''' Sets the device's date and time; the device answers with a GotDateTimeResponse carrying
    ''' CallID. True when the message went out.
    ''' </summary>
    Public Function SendSetDateTime(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                    ByVal EncryptKey As String, ByVal CallID As String, ByVal NewDateTime As Date) As Boolean
        Return SendCommand(VoipPacket.MSG_SET_DATETIME, MacNum, DevType, IPAddr, EncryptKey, 0,
                           {FixMacForBox(MacNum), NewDateTime.ToString(VoipPacket.DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)},
                           False, CallID)
    End Function

    ''' <summary>
    ''' Makes the device synchronize its clock with its time server; answered like SendSetDateTime.
    ''' </summary>
    Public Function SendNtpSynch(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                 ByVal EncryptKey As String, ByVal CallID As String) As Boolean
        Return SendCommand(VoipPacket.MSG_NTP_SYNCH, MacNum, DevType, IPAddr, EncryptKey, 0, {FixMacForBox(MacNum)}, False, CallID)
    End Function

    ''' <summary>
    ''' Sends the volume changes for one channel; the page volumes go only when HasPageVol, the
    ''' external volumes only when HasExtVols. The device answers with VolumeAdjusted.
    ''' </summary>
    Public Function SetVolumeRealTime(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                      ByVal EncryptKey As String, ByVal MsgID As Integer, ByVal Channel As Integer,
                                      ByVal Params As VolumeParams, ByVal HasPageVol As Boolean, ByVal HasExtVols As Boolean) As Boolean
        Dim Values As New List(Of String)
        If Params Is Nothing Then Return False
        Values.Add(FixMacForBox(MacNum))
        Values.Add(CStr(MsgID))
        Values.Add(CStr(Channel))
        Values.Add(CStr(CInt(Params.InputFlag)))
        Values.Add(CStr(Params.InputVol))
        Values.Add(CStr(CInt(Params.OutputFlag)))
        Values.Add(CStr(Params.OutputVol))
        Values.Add(CStr(CInt(If(HasPageVol, Params.PageFlag, VolUseFlags.Ignore))))
        Values.Add(CStr(Params.PageVol))
        Values.Add(CStr(CInt(If(HasExtVols, Params.ExtRecFlag, VolUseFlags.Ignore))))
        Values.Add(CStr(Params.ExtRecVol))
        Values.Add(CStr(CInt(If(HasExtVols, Params.ExtXmtFlag, VolUseFlags.Ignore))))
        Values.Add(CStr(Params.ExtXmtVol))
        Return SendCommand(VoipPacket.MSG_VOL_ADJUST, MacNum, DevType, IPAddr, EncryptKey, Channel, Values.ToArray, False)
    End Function

    ''' <summary>
    ''' Tells the device to keep (save) or drop (restore from file) the volumes of one channel.
    ''' </summary>
    Public Function SetVolumeFinalize(ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                      ByVal EncryptKey As String, ByVal MsgID As Integer, ByVal Channel As Integer,
                                      ByVal FinalizeFlag As VolFinalizeFlags) As Boolean
        Return SendCommand(VoipPacket.MSG_VOL_FINALIZE, MacNum, DevType, IPAddr, EncryptKey, Channel,
                           {FixMacForBox(MacNum), CStr(MsgID), CStr(Channel), CStr(CInt(FinalizeFlag))}, False)
    End Function
#End Region

#Region "Private Methods"
    Private Sub AddKnownKey(ByVal EncryptKey As String)
        If String.IsNullOrWhiteSpace(EncryptKey) Then Exit Sub
        SyncLock m_KnownKeys
            If Not m_KnownKeys.Contains(EncryptKey) Then
                m_KnownKeys.Add(EncryptKey)
                SyncLock m_Crypto
                    m_Crypto.CreateEncryptors(New List(Of String)({EncryptKey}))
                End SyncLock
            End If
        End SyncLock
    End Sub

    Private Function EncryptPacket(ByVal EncryptKey As String, ByVal Packet() As Byte) As Byte()
        SyncLock m_Crypto
            Return m_Crypto.EncryptCtrl(EncryptKey, Packet)
        End SyncLock
    End Function

    ''' <summary>
    ''' The tool's network settings, read once from the database.
    ''' </summary>
    Private Function GetNetOptions() As dbNetOption
        Dim NetOps As dbNetOption = Nothing
        Try
            If m_NetOps Is Nothing AndAlso dbAccess IsNot Nothing Then
                If dbAccess.NetOptions_GetOptions(NetOps) Then m_NetOps = NetOps
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return m_NetOps
    End Function

    ''' <summary>
    ''' The socket for commands and their replies, on a free local port; multicasts go out with
    ''' the TTL of the network settings.
    ''' </summary>
    Private Function OpenCommandClient() As Boolean
        Dim Client As UdpClient = Nothing
        Dim NetOps As dbNetOption

        Try
            SyncLock m_SocketLock
                If m_CmdReceiver Is Nothing Then
                    Client = New UdpClient(New IPEndPoint(IPAddress.Any, 0))
                    Client.EnableBroadcast = True
                    NetOps = GetNetOptions()
                    If (NetOps IsNot Nothing) AndAlso (NetOps.TTL > 0) Then
                        Client.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive, CInt(NetOps.TTL))
                    End If
                    m_CmdReceiver = New clsReceiver(Me, Client, "", 0)
                End If
            End SyncLock
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            If Client IsNot Nothing Then Client.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A monitor socket on Port, shared with other listeners of the same port; a multicast
    ''' address is joined (JoinFailed is set when that fails), any other address only names the
    ''' port's traffic.
    ''' </summary>
    Private Function OpenListener(ByVal Address As String, ByVal Port As Integer, ByRef JoinFailed As Boolean) As Boolean
        Dim Client As UdpClient = Nothing
        Dim GroupAddr As IPAddress = Nothing
        Dim Joined As String = ""

        Try
            If Port <= 0 Then Return False
            Client = New UdpClient()
            Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            Client.Client.Bind(New IPEndPoint(IPAddress.Any, Port))
            Client.EnableBroadcast = True
            If IPAddress.TryParse(Trim(Address), GroupAddr) AndAlso IsMulticast(GroupAddr) Then
                Try
                    Client.JoinMulticastGroup(GroupAddr)
                    Joined = GroupAddr.ToString
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                    JoinFailed = True
                End Try
            End If
            SyncLock m_SocketLock
                m_Listeners.Add(New clsReceiver(Me, Client, Joined, Port, Trim(Address)))
            End SyncLock
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            If Client IsNot Nothing Then Client.Close()
            Return False
        End Try
    End Function

    Private Shared Function IsMulticast(ByVal Addr As IPAddress) As Boolean
        If Addr.AddressFamily <> AddressFamily.InterNetwork Then Return Addr.IsIPv6Multicast
        Dim FirstByte As Byte = Addr.GetAddressBytes()(0)
        Return (FirstByte >= 224) AndAlso (FirstByte <= 239)
    End Function

    Private Function SendPacket(ByVal Packet() As Byte, ByVal Dest As IPEndPoint) As Boolean
        Dim Receiver As clsReceiver
        Try
            SyncLock m_SocketLock
                Receiver = m_CmdReceiver
            End SyncLock
            If (Receiver Is Nothing) OrElse (Packet Is Nothing) Then Return False
            Receiver.Client.Send(Packet, Packet.Length, Dest)
            Return True
        Catch ex As SocketException
            'an unreachable host is no fault of the tool
            Return False
        Catch ex As Exception
            If Not m_Disposed Then Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one command to a device at its address on the setup port, encrypted with EncryptKey
    ''' when one is given. With WaitForAck it is sent up to CMD_ATTEMPTS times until the device
    ''' acknowledges it (an ACK with the same call ID and the device's MAC); otherwise the result
    ''' tells whether it went out.
    ''' </summary>
    Private Function SendCommand(ByVal MsgID As String, ByVal MacNum As String, ByVal DevType As Integer, ByVal IPAddr As String,
                                 ByVal EncryptKey As String, ByVal Channel As Integer, ByVal Values As String(),
                                 ByVal WaitForAck As Boolean, Optional ByVal CallID As String = "") As Boolean
        Dim BoxMsg As New VoipBoxMessage
        Dim NetOps As dbNetOption
        Dim DestAddr As IPAddress = Nothing
        Dim Dest As IPEndPoint
        Dim Packet() As Byte

        Try
            BoxMsg.EncryptKey = If(EncryptKey, "")
            BoxMsg.BoxRec = New dbBox
            BoxMsg.BoxRec.MacNum = FixMacForTool(Trim(MacNum))
            BoxMsg.BoxRec.DevType = DevType
            BoxMsg.BoxRec.IPAddr = Trim(IPAddr)

            NetOps = GetNetOptions()
            If (NetOps Is Nothing) OrElse (NetOps.NetworkPort <= 0) Then Return False
            If String.IsNullOrEmpty(BoxMsg.BoxRec.MacNum) OrElse Not IPAddress.TryParse(BoxMsg.BoxRec.IPAddr, DestAddr) Then Return False
            If Not OpenCommandClient() Then Return False
            Dest = New IPEndPoint(DestAddr, NetOps.NetworkPort)

            If String.IsNullOrEmpty(CallID) Then CallID = ComputeCallID()
            Packet = VoipPacket.Build(MsgID, CallID, Channel, Values)
            If Not String.IsNullOrWhiteSpace(BoxMsg.EncryptKey) Then
                AddKnownKey(BoxMsg.EncryptKey)
                Packet = EncryptPacket(BoxMsg.EncryptKey, Packet)
                If Packet Is Nothing Then Return False
            End If

            If Not WaitForAck Then
                BoxMsg.MsgSent = SendPacket(Packet, Dest)
                BoxMsg.Result = BoxMsg.MsgSent
            Else
                SyncLock m_CommandLock
                    AddResponseType(VoipPacket.MSG_ACK)
                    ClearResponses()
                    Try
                        For Attempt As Integer = 1 To CMD_ATTEMPTS
                            If SendPacket(Packet, Dest) Then
                                BoxMsg.MsgSent = True
                                If WaitForAckFrom(CallID, BoxMsg.BoxRec.MacNum, ACK_TIMEOUT) Then
                                    BoxMsg.Result = True
                                    Exit For
                                End If
                            End If
                        Next
                    Finally
                        RemoveResponseType(VoipPacket.MSG_ACK)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return BoxMsg.Result
    End Function

    Private Function WaitForAckFrom(ByVal CallID As String, ByVal MacNum As String, ByVal TimeoutMS As Integer) As Boolean
        Dim Watch As Stopwatch = Stopwatch.StartNew
        Dim Pkt As VoipPacket
        Dim AckMac As String

        Do While Watch.ElapsedMilliseconds < TimeoutMS
            Pkt = NextResponse(RESPONSE_POLL_MS)
            If (Pkt IsNot Nothing) AndAlso (Pkt.PacketID = VoipPacket.MSG_ACK) AndAlso IsValidCallResponse(CallID, Pkt.CallID) Then
                AckMac = FixMacForTool(Pkt.GetValue(0))
                If (AckMac.Length = 0) OrElse (AckMac = MacNum) Then Return True
            End If
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Waits up to TimeoutMS for scan replies, building a box from each new device that is
    ''' wanted (see ScanForDevices).
    ''' </summary>
    Private Sub CollectScanReplies(ByVal CallID As String, ByVal TimeoutMS As Integer, ByVal UseSecureComm As Boolean,
                                   ByVal ScanAll As Boolean, ByVal Wanted As HashSet(Of String), ByVal Found As Dictionary(Of String, dbBox))
        Dim Watch As Stopwatch = Stopwatch.StartNew
        Dim Pkt As VoipPacket
        Dim DiscInfo As DiscoveryInfo
        Dim NewBox As dbBox
        Dim MacNum As String

        Do While (Watch.ElapsedMilliseconds < TimeoutMS) AndAlso Not m_ScanStop
            Pkt = NextResponse(RESPONSE_POLL_MS)
            If (Pkt IsNot Nothing) AndAlso (Pkt.PacketID = VoipPacket.MSG_SCAN_REPLY) AndAlso IsValidCallResponse(CallID, Pkt.CallID) AndAlso
               (Pkt.DataValues.Length >= DiscoveryHelper.NUM_ITEMS_SCAN_REPLY) Then
                DiscInfo = DiscoveryHelper.GetScanReplyInfo(Pkt.DataValues, Pkt.ExtValues)
                If DiscInfo IsNot Nothing Then
                    MacNum = FixMacForTool(DiscInfo.MacNum)
                    DiscInfo.MacNum = MacNum
                    If String.IsNullOrEmpty(DiscInfo.IPAddr) AndAlso (Pkt.Source IsNot Nothing) Then
                        DiscInfo.IPAddr = Pkt.Source.Address.ToString
                    End If
                    If (MacNum.Length > 0) AndAlso Not Found.ContainsKey(MacNum) AndAlso (Wanted.Contains(MacNum) <> ScanAll) Then
                        NewBox = DiscoveryHelper.BuildBoxFromInfo(DiscInfo, False, False, False, UseSecureComm)
                        If NewBox IsNot Nothing Then
                            Found.Add(MacNum, NewBox)
                            RaiseEvent ScanStatusChanged(Me, New ScanEventArgs(String.Format("Scanning for devices, {0} found...", Found.Count)))
                            If (Not ScanAll) AndAlso (Found.Count >= Wanted.Count) Then Exit Do
                        End If
                    End If
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Where scan requests go: the scan address of the network settings (or the broadcast
    ''' address when multicast scans are off) on the setup port, and every address of the subnets
    ''' set up for scanning on the setup port (primary) and the router port.
    ''' </summary>
    Private Function GetScanTargets() As List(Of IPEndPoint)
        Dim Targets As New List(Of IPEndPoint)
        Dim NetOps As dbNetOption = GetNetOptions()
        Dim ScanAddr As IPAddress = Nothing
        Dim Subnets As List(Of dbSubnet) = Nothing
        Dim NextAddr As dbScanAddress

        If (NetOps Is Nothing) OrElse (NetOps.NetworkPort <= 0) Then Return Targets

        If NetOps.MulticastScan Then
            If IPAddress.TryParse(Trim(NetOps.ControlAddress), ScanAddr) Then Targets.Add(New IPEndPoint(ScanAddr, NetOps.NetworkPort))
        Else
            Targets.Add(New IPEndPoint(IPAddress.Broadcast, NetOps.NetworkPort))
        End If

        Try
            If dbAccess.Subnets_GetAllForScan(Subnets) AndAlso (Subnets IsNot Nothing) Then
                For Each Subnet As dbSubnet In Subnets
                    Subnet.BeginRangeEnum()
                    NextAddr = Subnet.GetNextScanAddress()
                    Do While NextAddr IsNot Nothing
                        If IPAddress.TryParse(NextAddr.IPAddr, ScanAddr) Then
                            If NextAddr.ScanPrimary Then Targets.Add(New IPEndPoint(ScanAddr, NetOps.NetworkPort))
                            If NextAddr.ScanRouter AndAlso (NetOps.RouterPort > 0) Then Targets.Add(New IPEndPoint(ScanAddr, NetOps.RouterPort))
                        End If
                        NextAddr = Subnet.GetNextScanAddress()
                    Loop
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Targets
    End Function

    ''' <summary>
    ''' An empty or "0" call ID on either side matches any call.
    ''' </summary>
    Private Shared Function IsValidCallResponse(ByVal SendCallID As String, ByVal RespCallID As String) As Boolean
        If String.IsNullOrEmpty(SendCallID) OrElse SendCallID = VoipPacket.DEF_CALL_ID Then Return True
        If String.IsNullOrEmpty(RespCallID) OrElse RespCallID = VoipPacket.DEF_CALL_ID Then Return True
        Return String.Equals(SendCallID, RespCallID, StringComparison.Ordinal)
    End Function

    Private Sub AddResponseType(ByVal MsgID As String)
        SyncLock m_RespLock
            m_RespTypes.Add(MsgID)
        End SyncLock
    End Sub

    Private Sub RemoveResponseType(ByVal MsgID As String)
        SyncLock m_RespLock
            m_RespTypes.Remove(MsgID)
        End SyncLock
    End Sub

    Private Sub ClearResponses()
        SyncLock m_RespLock
            m_RespQueue.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' The next queued reply, waiting up to WaitMS for one. On a thread with a message loop the
    ''' loop is pumped while waiting, so a Stop button still works during a scan.
    ''' </summary>
    Private Function NextResponse(ByVal WaitMS As Integer) As VoipPacket
        SyncLock m_RespLock
            If m_RespQueue.Count > 0 Then Return m_RespQueue.Dequeue()
        End SyncLock
        If System.Windows.Forms.Application.MessageLoop Then
            System.Windows.Forms.Application.DoEvents()
        End If
        m_RespSignal.WaitOne(WaitMS)
        SyncLock m_RespLock
            If m_RespQueue.Count > 0 Then Return m_RespQueue.Dequeue()
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>
    ''' Called by the receiving threads for every datagram: unwraps encrypted packets, then
    ''' raises the event for beacons, paging, date/time and volume messages, and queues replies a
    ''' command or scan waits for.
    ''' </summary>
    Private Sub ProcessPacket(ByVal MsgBytes() As Byte, ByVal Source As IPEndPoint)
        Dim GroupID As String = ""
        Dim Pkt As VoipPacket

        Try
            If VoipPacket.IsEncrypted(MsgBytes) Then
                GroupID = VoipEncryptor.GetGroupHexFromPacket(MsgBytes)
                SyncLock m_Crypto
                    MsgBytes = m_Crypto.DecryptCtrl(MsgBytes)
                End SyncLock
                If MsgBytes Is Nothing Then Exit Sub
            End If
            Pkt = VoipPacket.Parse(MsgBytes, Source)
            If Pkt Is Nothing Then Exit Sub
            Pkt.GroupID = GroupID

            Select Case Pkt.PacketID
                Case VoipPacket.MSG_VIP_BEACON, VoipPacket.MSG_TOOL_BEACON
                    If m_BeaconsActive Then ProcessBeacon(Pkt)

                Case VoipPacket.MSG_AUDIO_PAGE_START, VoipPacket.MSG_AUDIO_PAGE_STOP, VoipPacket.MSG_TEXT_PAGE_START, VoipPacket.MSG_TEXT_PAGE_STOP
                    If m_PagingActive Then
                        Dim PageItem As VoipPageItem = Pkt.GetPageItem()
                        If PageItem IsNot Nothing Then RaiseEvent PageMsgReceived(Me, New PageEventArgs(PageItem))
                    End If

                Case VoipPacket.MSG_DATETIME_RESP
                    If m_DateTimeActive Then ProcessDateTime(Pkt)

                Case VoipPacket.MSG_VOL_RESP
                    If m_VolumeActive AndAlso m_BufferData Then ProcessVolume(Pkt)

                Case Else
                    SyncLock m_RespLock
                        If m_RespTypes.Contains(Pkt.PacketID) Then
                            m_RespQueue.Enqueue(Pkt)
                            m_RespSignal.Set()
                        End If
                    End SyncLock
            End Select
        Catch ex As Exception
            If Not m_Disposed Then Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub ProcessBeacon(ByVal Pkt As VoipPacket)
        Dim DiscInfo As DiscoveryInfo = Nothing

        If Pkt.PacketID = VoipPacket.MSG_VIP_BEACON Then
            If Pkt.DataValues.Length >= DiscoveryHelper.NUM_ITEMS_VIP_BEACON Then
                DiscInfo = DiscoveryHelper.GetDeviceBeaconInfo(Pkt.DataValues, Pkt.ExtValues)
                If DiscInfo IsNot Nothing Then
                    DiscInfo.MacNum = FixMacForTool(DiscInfo.MacNum)
                    If DiscInfo.MacNum.Length = 0 Then DiscInfo = Nothing
                End If
            End If
        ElseIf Pkt.DataValues.Length >= DiscoveryHelper.NUM_ITEMS_TOOL_BEACON Then
            DiscInfo = DiscoveryHelper.GetToolBeaconInfo(Pkt.DataValues)
        End If

        If DiscInfo IsNot Nothing Then RaiseEvent BeaconPresent(Me, New BeaconEventArgs(DiscInfo))
    End Sub

    ''' <summary>
    ''' Data: MAC, error flag, date and time (blank when the device has none).
    ''' </summary>
    Private Sub ProcessDateTime(ByVal Pkt As VoipPacket)
        Dim Args As New DateTimeResponseArgs
        Dim DevTime As Date

        Args.MacNum = FixMacForTool(Pkt.GetValue(0))
        Args.CallID = Pkt.CallID
        Args.ErrorFlag = CInt(Val(Pkt.GetValue(1)))
        If Date.TryParseExact(Pkt.GetValue(2), VoipPacket.DATE_FORMAT, Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None, DevTime) Then
            Args.CurrDateTime = DevTime
        End If
        If Args.MacNum.Length > 0 Then RaiseEvent GotDateTimeResponse(Me, Args)
    End Sub

    ''' <summary>
    ''' Data: MAC, message ID, channel, input, output, page, external receive and external
    ''' transmit volume, page volume flag, external volumes flag.
    ''' </summary>
    Private Sub ProcessVolume(ByVal Pkt As VoipPacket)
        Dim Resp As New VolResponse

        Resp.MacNum = FixMacForTool(Pkt.GetValue(0))
        Resp.MessageID = CInt(Val(Pkt.GetValue(1)))
        Resp.Channel = CInt(Val(Pkt.GetValue(2)))
        Resp.InputVol = CInt(Val(Pkt.GetValue(3)))
        Resp.OutputVol = CInt(Val(Pkt.GetValue(4)))
        Resp.PageVol = CInt(Val(Pkt.GetValue(5)))
        Resp.ExtRecVol = CInt(Val(Pkt.GetValue(6)))
        Resp.ExtXmtVol = CInt(Val(Pkt.GetValue(7)))
        Resp.HasPageVol = StringToBool(Pkt.GetValue(8))
        Resp.HasExtVols = StringToBool(Pkt.GetValue(9))
        RaiseEvent VolumeAdjusted(Me, New VolRespEventArgs(Resp))
    End Sub
#End Region

#Region "Private Classes"
    ''' <summary>
    ''' One socket and the thread that reads it.
    ''' </summary>
    Private Class clsReceiver
        Private ReadOnly m_Owner As clsUDPComm
        Private ReadOnly m_Thread As Thread
        Private m_Closed As Boolean

        Public ReadOnly Property Client As UdpClient
        ''' <summary>
        ''' The multicast group joined, "" when none.
        ''' </summary>
        Public ReadOnly Property JoinedGroup As String
        ''' <summary>
        ''' The address the listener was opened for.
        ''' </summary>
        Public ReadOnly Property MultiAddress As String
        Public ReadOnly Property Port As Integer

        Public Sub New(ByVal Owner As clsUDPComm, ByVal Client As UdpClient, ByVal JoinedGroup As String, ByVal Port As Integer,
                       Optional ByVal MultiAddress As String = "")
            m_Owner = Owner
            _Client = Client
            _JoinedGroup = JoinedGroup
            _MultiAddress = MultiAddress
            _Port = Port
            m_Thread = New Thread(AddressOf ReceiveLoop)
            m_Thread.IsBackground = True
            m_Thread.Name = "clsUDPComm receive"
            m_Thread.Start()
        End Sub

        Private Sub ReceiveLoop()
            Dim Remote As New IPEndPoint(IPAddress.Any, 0)
            Dim MsgBytes() As Byte

            Do Until m_Closed
                MsgBytes = Nothing
                Try
                    MsgBytes = Client.Receive(Remote)
                Catch ex As ObjectDisposedException
                    Exit Do
                Catch ex As SocketException
                    If Not m_Closed Then Thread.Sleep(1)
                Catch ex As Exception
                    If Not m_Closed Then Trace.WriteLine(ex.ToString)
                    Exit Do
                End Try
                If (Not m_Closed) AndAlso (MsgBytes IsNot Nothing) Then
                    m_Owner.ProcessPacket(MsgBytes, New IPEndPoint(Remote.Address, Remote.Port))
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Closing the socket ends a blocked Receive; the thread then gets STOP_TIMEOUT to finish.
        ''' </summary>
        Public Sub Close()
            m_Closed = True
            Try
                If JoinedGroup.Length > 0 Then Client.DropMulticastGroup(IPAddress.Parse(JoinedGroup))
            Catch ex As Exception
            End Try
            Try
                Client.Close()
            Catch ex As Exception
            End Try
            Try
                If (m_Thread IsNot Nothing) AndAlso (m_Thread IsNot Thread.CurrentThread) Then m_Thread.Join(STOP_TIMEOUT)
            Catch ex As Exception
            End Try
        End Sub
    End Class
#End Region

End Class
End Namespace
