' Sends commands to networked devices over UDP and gathers their acknowledgments and broadcast
' status packets on one local port, optionally joined to a multicast group. InitCommunications
' opens a receive client bound to the given port and a send client on an ephemeral port, then
' starts a receive thread that reads datagrams and a processing thread that parses them. A
' datagram is queued only if its leading packet ID is registered in the response-type set:
' acknowledgments go to a response queue that SendMessageToDevices polls on the calling thread,
' and beacons go to a receive queue that the processing thread drains before raising
' BeaconPresent. StartNetworkDiag and StopNetworkDiag register or remove the beacon type, and
' CloseCommunications or Dispose stops both threads and releases every socket and queue. Every
' packet is a comma-separated, null-terminated ASCII header padded to 64 bytes, followed by
' comma-separated ASCII data.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading


Namespace VIPComm
    ''' <summary>
    ''' InitCommunications must succeed before the other public calls do anything useful, because
    ''' message data carries the local port and response types can only be registered while
    ''' communications are open.
    ''' </summary>
    Friend Class clsUDPComm
        Implements IDisposable

#Region "Events"

        ''' <summary>
        ''' Handlers run on the internal processing thread, not on the thread that opened
        ''' communications, so a handler that touches UI controls has to marshal to the UI thread
        ''' itself.
        ''' </summary>
        Public Delegate Sub BeaconPresentEventHandler(ByVal sender As Object, ByVal e As BeaconEventArgs)
        Public Event BeaconPresent As BeaconPresentEventHandler

#End Region

#Region "Constants"

        ''' <summary>
        ''' Used in a header when no call ID is supplied; IsValidCallResponse treats it as matching
        ''' any call, and SendMessageToDevices sends nothing when ComputeCallID falls back to it.
        ''' </summary>
        Private Const DEF_CALL_ID As String = "0"
        ''' <summary>
        ''' Hop count written into every header that SendMessageToDevices builds.
        ''' </summary>
        Private Const DEF_HOP_COUNTER As Integer = 128
        ''' <summary>
        ''' Compared with SocketException.ErrorCode in SendMessageToDevices so that send failures
        ''' with this code are not logged.
        ''' </summary>
        Private Const UNREACHABLE_HOST As Integer = 10065
        ''' <summary>
        ''' I/O control code applied to both sockets in InitCommunications with four-byte input and
        ''' output buffers; if applying it fails, the error is logged and initialization carries on.
        ''' </summary>
        Private Const SIO_UDP_CONNRESET As Integer = -1744830452

        ''' <summary>
        ''' Milliseconds CloseCommunications waits for each worker thread to end before aborting it.
        ''' </summary>
        Private Const STOP_TIMEOUT As Integer = 1000
        ''' <summary>
        ''' Milliseconds SendMessageToDevices keeps polling for acknowledgments after its sends
        ''' before giving up on boxes that have not answered.
        ''' </summary>
        Private Const ACKTimeout As Integer = 2000
        ''' <summary>
        ''' Pause after every send attempt so that back-to-back datagrams to many boxes are spaced
        ''' apart.
        ''' </summary>
        Private Const PacketDelayMS As Integer = 15
        ''' <summary>
        ''' Pause between polls of the response queue while acknowledgments are still outstanding.
        ''' </summary>
        Private Const ResponseWaitMS As Integer = 20

        ''' <summary>
        ''' Size of the fixed header area: shorter headers are zero-padded to it, longer ones are
        ''' cut to it, and data always starts at this byte offset.
        ''' </summary>
        Private Const HEADER_SIZE As Integer = 64
        ''' <summary>
        ''' Minimum number of comma-separated header fields ExtractHeaderInfo needs before it
        ''' accepts a header.
        ''' </summary>
        Private Const NUM_HEADER_VALS As Integer = 5
        ''' <summary>
        ''' Minimum number of data fields a beacon must carry; fields beyond this count are optional
        ''' extras read by ProcessBeaconPacket.
        ''' </summary>
        Private Const NUM_BASE_BEACON_VALS As Integer = 15

        ''' <summary>
        ''' Packet IDs are compared as strings with the text before the first comma of a received
        ''' packet.
        ''' </summary>
        Private Const MsgACK As String = "492"
        Private Const MsgVIPBeacon As String = "493"
        Private Const MsgDebug As String = "11002"


#End Region

#Region "Variables"

        ''' <summary>
        ''' Set by CloseCommunications and cleared by InitCommunications; both worker loops test it
        ''' to know when to exit, and ProcessBeaconPacket raises no event once it is set.
        ''' </summary>
        Private m_Stopped As Boolean
        ''' <summary>
        ''' Set by Dispose before closing, so the close path skips logging the exceptions it raises
        ''' while tearing down.
        ''' </summary>
        Private m_Disposed As Boolean

        ''' <summary>
        ''' True only after InitCommunications finished successfully; AddResponseType refuses to
        ''' register types while it is False.
        ''' </summary>
        Private m_CommInit As Boolean
        ''' <summary>
        ''' ReceivePackets drops every datagram while this is False, acknowledgments included; it
        ''' turns True only at the end of a successful InitCommunications.
        ''' </summary>
        Private m_BufferPackets As Boolean
        ''' <summary>
        ''' Multicast group joined in InitCommunications, or empty when none; CloseCommunications
        ''' drops the group only when this is non-empty.
        ''' </summary>
        Private m_MultiAddress As String
        ''' <summary>
        ''' Receive port; also sent to boxes by BuildSetDebugData as the port to send debug data to,
        ''' so it must be above zero before any message can be built.
        ''' </summary>
        Private m_LocalPort As Integer

        ''' <summary>
        ''' Bound to any local address and an ephemeral port, used only for outgoing commands.
        ''' </summary>
        Private m_SendClient As UdpClient
        ''' <summary>
        ''' Bound to the caller's port; the receive thread blocks on it, and closing it is what lets
        ''' that thread get out of a blocked Receive.
        ''' </summary>
        Private m_RecClient As UdpClient
        Private m_ReceiveThread As Thread
        Private m_ProcessThread As Thread
        Private ReadOnly m_ReceiveLock As New Object     'lock for Sub ProcessReceiveQueue
        ''' <summary>
        ''' Auto-reset, so each Set wakes the processing thread once; the thread then drains the
        ''' whole receive queue, so several enqueues between wakes are not lost.
        ''' </summary>
        Private m_DataSignal As AutoResetEvent
        ''' <summary>
        ''' Manual-reset, so once CloseCommunications sets it the processing thread cannot block
        ''' again until InitCommunications resets it.
        ''' </summary>
        Private m_StopSignal As ManualResetEvent
        ''' <summary>
        ''' Holds the caller's own set object from StartNetworkDiag, not a copy; guarded by
        ''' m_FilterLock.
        ''' </summary>
        Private m_BeaconFilter As HashSet(Of Integer)
        Private ReadOnly m_FilterLock As New Object
        ''' <summary>
        ''' Packet IDs the receive thread is allowed to queue; guarded by m_MsgTypeLock and changed
        ''' through AddResponseType and RemoveResponseType.
        ''' </summary>
        Private m_RespMsgTypes As HashSet(Of String)
        Private ReadOnly m_ResponseLock As New Object
        Private ReadOnly m_MsgTypeLock As New Object
        ''' <summary>
        ''' Beacons waiting for the processing thread; guarded by m_ReceiveLock.
        ''' </summary>
        Private m_ReceiveQueue As Queue(Of clsMsgReceived)
        ''' <summary>
        ''' Acknowledgments waiting for SendMessageToDevices; guarded by m_ResponseLock and polled
        ''' rather than signalled.
        ''' </summary>
        Private m_ResponseQueue As Queue(Of clsMsgReceived)

#End Region

#Region "Constructors and Destructor"

        ''' <summary>
        ''' Only sets an idle state; no socket or thread exists until InitCommunications runs,
        ''' although both wait handles are created here and kept for the object's lifetime.
        ''' </summary>
        Public Sub New()
            Try
                m_MultiAddress = ""
                m_LocalPort = 0
                m_Stopped = False
                m_CommInit = False
                m_BufferPackets = False
                m_Disposed = False
                m_DataSignal = New AutoResetEvent(False)
                m_StopSignal = New ManualResetEvent(False)
                m_SendClient = Nothing
                m_RecClient = Nothing
                m_ReceiveThread = Nothing
                m_ProcessThread = Nothing
                m_BeaconFilter = Nothing
                m_RespMsgTypes = Nothing
                m_ReceiveQueue = Nothing
                m_ResponseQueue = Nothing

            Catch ex As Exception
                ErrorLog.WriteException(ex)

            End Try

        End Sub

        ''' <summary>
        ''' The flag is set before closing so that CloseCommunications skips its logging, and a
        ''' second call does nothing; any exception here is swallowed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If Not m_Disposed Then
                    m_Disposed = True
                    CloseCommunications()
                End If

            Catch ex As Exception

            End Try

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Clearing this while open makes the receive thread drop all packets, including
        ''' acknowledgments that SendMessageToDevices is waiting for.
        ''' </summary>
        Public Property BufferPackets() As Boolean
            Get
                Return m_BufferPackets
            End Get
            Set(ByVal value As Boolean)
                m_BufferPackets = value
            End Set
        End Property

        Public ReadOnly Property CommunicationsOpen() As Boolean
            Get
                Return m_CommInit
            End Get
        End Property

        Public ReadOnly Property LocalPort() As Integer
            Get
                Return m_LocalPort
            End Get
        End Property

        Public ReadOnly Property MulticastAddress() As String
            Get
                Return m_MultiAddress
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Tears down in an order the worker threads rely on: raise stop flags, drop the multicast
        ''' group, close the receive socket, join the processing thread and then the receive thread,
        ''' close the send socket, and empty the shared collections under their locks. Each step has
        ''' its own Try, so a failure in one still lets the rest run. It may be called when nothing
        ''' is open, and InitCommunications calls it first to clear any earlier state.
        ''' </summary>
        Public Sub CloseCommunications()
            Dim McastAddr As IPAddress

            Try
                ' Flags are raised before any socket closes so that the worker loops see m_Stopped
                ' when their blocking calls return and exit instead of logging or retrying.
                m_BufferPackets = False
                m_Stopped = True
                ' Wakes the processing thread out of WaitAny; index 0 is the stop signal, so it
                ' takes priority if data is signalled too.
                m_StopSignal.Set()

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            Try
                ' The group address is parsed again from m_MultiAddress, which only holds a value
                ' after a successful join.
                If m_RecClient IsNot Nothing Then
                    If m_MultiAddress.Length > 0 Then
                        McastAddr = IPAddress.Parse(m_MultiAddress)
                        m_RecClient.DropMulticastGroup(McastAddr)
                    End If
                End If

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            Try
                ' Closed before the joins because the receive thread is usually blocked in
                ' Receive, and only closing the socket makes that call return by throwing.
                If m_RecClient IsNot Nothing Then m_RecClient.Close()

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            Try
                ' A live thread gets STOP_TIMEOUT milliseconds to leave its loop before being
                ' aborted; both worker loops catch ThreadAbortException quietly.
                If m_ProcessThread IsNot Nothing Then
                    If m_ProcessThread.IsAlive Then
                        If Not m_ProcessThread.Join(STOP_TIMEOUT) Then
                            m_ProcessThread.Abort()
                        End If
                    End If
                    m_ProcessThread = Nothing
                End If

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            Try
                If m_ReceiveThread IsNot Nothing Then
                    If m_ReceiveThread.IsAlive = True Then
                        If Not m_ReceiveThread.Join(STOP_TIMEOUT) Then
                            m_ReceiveThread.Abort()
                        End If
                    End If
                    m_ReceiveThread = Nothing
                End If

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            Try
                m_RecClient = Nothing

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            Try
                ' Closed after both threads are down; the send client is only used by
                ' SendMessageToDevices on the caller's thread.
                If m_SendClient IsNot Nothing Then
                    m_SendClient.Close()
                    m_SendClient = Nothing
                End If

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
            End Try

            ' Each collection is cleared under the same lock its users take, so a worker still
            ' finishing cannot enqueue into a half-released queue. This also clears the filter set
            ' the caller handed to StartNetworkDiag, because it is the same object.
            Try
                SyncLock m_ReceiveLock
                    If m_ReceiveQueue IsNot Nothing Then
                        m_ReceiveQueue.Clear()
                        m_ReceiveQueue = Nothing
                    End If
                End SyncLock

                SyncLock m_ResponseLock
                    If m_ResponseQueue IsNot Nothing Then
                        m_ResponseQueue.Clear()
                        m_ResponseQueue = Nothing
                    End If
                End SyncLock

                SyncLock m_MsgTypeLock
                    If m_RespMsgTypes IsNot Nothing Then
                        m_RespMsgTypes.Clear()
                        m_RespMsgTypes = Nothing
                    End If
                End SyncLock

                SyncLock m_FilterLock
                    If m_BeaconFilter IsNot Nothing Then
                        m_BeaconFilter.Clear()
                        m_BeaconFilter = Nothing
                    End If
                End SyncLock

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)

            Finally
                ' Runs even when a step above failed, so CommunicationsOpen and LocalPort always
                ' read as closed afterwards.
                m_MultiAddress = ""
                m_LocalPort = 0
                m_BufferPackets = False
                m_CommInit = False

            End Try

        End Sub

        ''' <summary>
        ''' Returns True when both sockets and both threads are running; InitErrors comes back True
        ''' on any failure and also when only the multicast join failed, in which case the function
        ''' still returns True. A port of zero or less opens nothing, returns False and sets
        ''' InitErrors. On failure, Finally calls CloseCommunications again so no half-opened socket
        ''' or thread is left behind.
        ''' </summary>
        Public Function InitCommunications(ByVal MultiAddr As String, ByVal Port As Integer, ByRef InitErrors As Boolean) As Boolean
            Dim McastAddr As IPAddress
            Dim SockOK As Boolean
            Dim Input(3) As Byte            'need this to set UDP client behavior
            Dim Output(3) As Byte

            Try
                SockOK = False
                InitErrors = False

                'make sure all port and thread references are cleared
                CloseCommunications()

                ' With no valid port every step is skipped; SockOK stays False, so Finally reports
                ' the error and closes.
                If Port > 0 Then
                    m_LocalPort = Port
                    m_Stopped = False
                    m_StopSignal.Reset()
                    m_DataSignal.Reset()
                    ' Fresh collections are created because CloseCommunications set them to
                    ' Nothing; the beacon filter is left unset until StartNetworkDiag supplies
                    ' one.
                    m_RespMsgTypes = New HashSet(Of String)
                    m_ReceiveQueue = New Queue(Of clsMsgReceived)
                    m_ResponseQueue = New Queue(Of clsMsgReceived)

                    'create the datagram socket for receive packets
                    m_RecClient = New UdpClient(New IPEndPoint(IPAddress.Any, Port))

                    'create the datagram socket for sending packets
                    m_SendClient = New UdpClient(New IPEndPoint(IPAddress.Any, 0))

                    'make sure the UDP client behavior is set correctly so that a failed receive won't
                    '   destroy the client
                    Try
                        m_RecClient.Client.IOControl(SIO_UDP_CONNRESET, Input, Output)
                    Catch ex As Exception
                        ErrorLog.WriteException(ex)
                    End Try

                    'make sure the UDP client behavior is set correctly so that a failed receive won't
                    '   destroy the client
                    Try
                        m_SendClient.Client.IOControl(SIO_UDP_CONNRESET, Input, Output)
                    Catch ex As Exception
                        ErrorLog.WriteException(ex)
                    End Try

                    'set up multicast if necessary
                    Try
                        ' An empty address means the socket listens only on its port; a bad
                        ' address or failed join is reported through InitErrors while the sockets
                        ' stay open.
                        If Len(MultiAddr) = 0 Then
                            m_MultiAddress = ""
                        Else
                            McastAddr = IPAddress.Parse(MultiAddr)
                            m_RecClient.JoinMulticastGroup(McastAddr)
                            m_MultiAddress = MultiAddr
                        End If
                    Catch ex As Exception
                        InitErrors = True
                    End Try

                    ' The receive thread starts reading at once, but it queues nothing until
                    ' Finally sets m_BufferPackets, so no packet is queued before initialization
                    ' is complete.
                    m_ReceiveThread = New Thread(AddressOf ReceivePackets)
                    m_ProcessThread = New Thread(AddressOf ProcessReceiveQueue)
                    m_ProcessThread.Start()
                    m_ReceiveThread.Start()
                    m_CommInit = True
                    SockOK = True
                End If

                Return SockOK

            Catch ex As SocketException
                ErrorLog.WriteException(ex)
                Return SockOK

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return SockOK

            Finally
                ' Finally runs after either Return, so buffering is turned on only for a
                ' successful open and every failure path ends closed.
                If SockOK Then
                    m_BufferPackets = True
                Else
                    InitErrors = True
                    CloseCommunications()
                End If

            End Try

        End Function

        ''' <summary>
        ''' Sends one command to every box in BoxItems and waits for each to acknowledge, marking
        ''' each entry's MsgSent and Result in place. An empty or missing dictionary counts as
        ''' success. Otherwise every entry must be acknowledged for the result to be True, so
        ''' entries that could not be sent make the call return False. Keys must be MAC numbers in
        ''' upper case with dashes, because acknowledgments are matched by key after FixMacForTool
        ''' converts the MAC they carry. It blocks the caller for up to ACKTimeout milliseconds
        ''' after sending and pumps Windows Forms messages while it waits.
        ''' </summary>
        Public Function SendMessageToDevices(ByVal MsgType As VIP_MSG_TYPES, ByRef BoxItems As Dictionary(Of String, clsBoxMessage)) As Boolean
            Dim Watch As Stopwatch
            Dim CallID As String
            Dim HdrVals As String
            Dim DataVals As String
            Dim BoxKey As String
            Dim MacNum As String
            Dim WaitDone As Boolean
            Dim ACKRecd As Boolean
            Dim SuccessCount As Integer
            Dim DataByte() As Byte = Nothing
            Dim ResultOK As Boolean
            Dim BoxItem As clsBoxMessage
            Dim PacketDataBytes() As String = Nothing
            Dim FullMsgPacket() As Byte = Nothing
            Dim ReceiveItem As clsMsgReceived = Nothing
            Dim HdrInfoRec As clsHeaderInfo = Nothing
            Dim IPAddr As IPAddress = Nothing
            Dim MsgHost As IPEndPoint = Nothing
            Dim ACKlist As HashSet(Of String) = Nothing

            Try
                ResultOK = False
                SuccessCount = 0

                If BoxItems Is Nothing Then
                    ResultOK = True
                ElseIf BoxItems.Count = 0 Then
                    ResultOK = True
                Else
                    ' One call ID is shared by every packet in this batch, so any acknowledgment
                    ' carrying it, or carrying no ID, counts for this batch.
                    CallID = ComputeCallID()
                    ' Version and channel are sent as zero; a message type with no header mapping
                    ' produces an empty header, and nothing is sent.
                    HdrVals = BuildMsgHeader(MsgType, 0, CallID, DEF_HOP_COUNTER, 0)

                    ' The "0" check catches the fallback ComputeCallID returns on error;
                    ' ComputeCallID never produces "0" otherwise.
                    If (CallID <> "0") And (Len(CallID) > 0) And (Len(HdrVals) > 0) Then
                        WaitDone = False

                        'set up to receive acknowledgments for all of the commands
                        ACKlist = New HashSet(Of String)
                        ' Stale acknowledgments from an earlier call are discarded before the ACK
                        ' type is registered, so only replies arriving from now on are seen.
                        ClearResponseQueue()
                        AddResponseType(MsgACK)

                        'send the messages to all of the boxes
                        For Each BoxEntry As KeyValuePair(Of String, clsBoxMessage) In BoxItems
                            FullMsgPacket = Nothing
                            MsgHost = Nothing

                            BoxKey = BoxEntry.Key
                            BoxItem = BoxEntry.Value
                            MacNum = BoxItem.MacNum

                            ' An entry with no MAC is skipped, and so is an entry whose MAC
                            ' repeats an earlier one; neither can be credited, so either makes the
                            ' overall result False.
                            If Len(MacNum) > 0 AndAlso Not ACKlist.Contains(MacNum) Then
                                DataVals = BuildMsgData(MsgType, BoxItem)

                                ' Empty message data, from an unsupported type or a missing debug
                                ' address, makes BuildFullMsg fail, and the box is skipped.
                                If BuildFullMsg(HdrVals, DataVals, FullMsgPacket) Then
                                    If (System.Net.IPAddress.TryParse(BoxItem.IPAddr, IPAddr)) Then
                                        MsgHost = New IPEndPoint(IPAddr, BoxItem.RemotePort)

                                        If MsgHost IsNot Nothing Then
                                            Try
                                                m_SendClient.Send(FullMsgPacket, FullMsgPacket.Length, MsgHost)
                                                ' Only entries marked here can be credited later, so
                                                ' a stray acknowledgment for a box that was not sent
                                                ' to is ignored.
                                                BoxItems(BoxKey).MsgSent = True
                                                ' ACKlist holds MACs still waiting for a reply; it
                                                ' shrinks as acknowledgments arrive and its
                                                ' emptiness ends the wait early.
                                                ACKlist.Add(MacNum)

                                            Catch ex As SocketException
                                                If ex.ErrorCode = UNREACHABLE_HOST Then
                                                    'don't log unreachable host errors.  This can happen when the MAC
                                                    '   address set in the tool does not match the MAC address of the box.
                                                    '   The ethernet hardware will not pass the message to the IOS and that
                                                    '   is reported as a "ICMP Destination Unreachable (Port Unreachable)"
                                                    '   error to any attempts to communicate with the invalid MAC address,
                                                    '   regardless of whether the IP address is correct.
                                                Else
                                                    ErrorLog.WriteException(ex)
                                                End If

                                            Catch ex As Exception
                                                ErrorLog.WriteException(ex)

                                            Finally
                                                ' In Finally, so the gap follows every send attempt,
                                                ' even one that threw.
                                                milliseconds(PacketDelayMS)
                                            End Try
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' If nothing was sent there is nothing to wait for and the result falls
                        ' through as failure for any non-empty dictionary.
                        If ACKlist.Count > 0 Then
                            Watch = Stopwatch.StartNew
                            Do Until WaitDone
                                ' Windows Forms messages are pumped so the calling UI thread keeps
                                ' responding during the wait.
                                System.Windows.Forms.Application.DoEvents()

                                Do While m_ResponseQueue.Count > 0 And ACKlist.Count > 0
                                    DataByte = Nothing
                                    ACKRecd = False
                                    ReceiveItem = Nothing

                                    System.Windows.Forms.Application.DoEvents()
                                    Thread.Sleep(1)

                                    'assume that if the first ACK has not been received within 6 seconds, none
                                    'of them will ever be received
                                    If Watch.ElapsedMilliseconds > (ACKTimeout * 3) Then
                                        RemoveResponseType(MsgACK)
                                    End If

                                    ' The receive thread enqueues concurrently, so the count is
                                    ' checked again under the lock before dequeuing.
                                    SyncLock m_ResponseLock
                                        If m_ResponseQueue.Count > 0 Then
                                            ReceiveItem = m_ResponseQueue.Dequeue()
                                        End If
                                    End SyncLock

                                    If ReceiveItem IsNot Nothing Then
                                        DataByte = ReceiveItem.MsgPacket

                                        If DataByte IsNot Nothing Then
                                            If ExtractHeaderInfo(DataByte, HdrInfoRec) Then
                                                ' A packet counts only if its header parses, its ID
                                                ' is the ACK ID and its call ID matches this batch
                                                ' under IsValidCallResponse's rules.
                                                If (HdrInfoRec.PacketID = MsgACK) AndAlso IsValidCallResponse(CallID, HdrInfoRec.CallID) Then
                                                    ACKRecd = True
                                                End If
                                            End If

                                            If ACKRecd Then
                                                ' The first data field of an acknowledgment is the
                                                ' responding box's MAC, in the box's colon form.
                                                If ExtractDataValues(DataByte, 1, PacketDataBytes) Then
                                                    MacNum = FixMacForTool(PacketDataBytes(0))

                                                    ' Each box is credited at most once, so a repeated
                                                    ' acknowledgment cannot push SuccessCount past the
                                                    ' number of boxes.
                                                    If BoxItems.ContainsKey(MacNum) AndAlso Not BoxItems(MacNum).Result AndAlso BoxItems(MacNum).MsgSent Then
                                                        BoxItems(MacNum).Result = True
                                                        SuccessCount += 1
                                                        ACKlist.Remove(MacNum)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Loop

                                ' The wait ends when every sent box has answered or ACKTimeout has
                                ' passed since the wait began; for example, three boxes sent with
                                ' two answering within 2000 ms ends by timeout with two entries
                                ' marked.
                                If ACKlist.Count = 0 Then
                                    WaitDone = True
                                ElseIf Watch.ElapsedMilliseconds > (ACKTimeout) Then
                                    WaitDone = True
                                End If

                                If Not WaitDone Then
                                    Thread.Sleep(ResponseWaitMS)
                                End If
                            Loop

                            Watch.Stop()
                        End If

                        ACKlist.Clear()
                    End If

                    ' Continuing that example, SuccessCount 2 against three entries returns False,
                    ' while the two answering entries keep Result True.
                    If SuccessCount = BoxItems.Count Then
                        ResultOK = True
                    End If
                End If

                Return ResultOK

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return ResultOK

            Finally
                ' Always unregisters the ACK type and empties the response queue, so later
                ' acknowledgments are dropped at receive time instead of piling up for the next
                ' call.
                RemoveResponseType(MsgACK)
                ClearResponseQueue()

            End Try

        End Function

        ''' <summary>
        ''' Registers the beacon type so the receive thread starts queuing beacons for the
        ''' processing thread; returns False when communications are not open. The filter set is
        ''' stored by reference, so later changes the caller makes to it take effect immediately,
        ''' and a null or empty set lets every device type through.
        ''' </summary>
        Public Function StartNetworkDiag(ByVal BeaconFilter As HashSet(Of Integer)) As Boolean
            Dim Result As Boolean

            Try
                SyncLock m_FilterLock
                    m_BeaconFilter = BeaconFilter
                End SyncLock

                Result = AddResponseType(MsgVIPBeacon)
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' Unregisters the beacon type so new beacons are dropped at receive time; beacons already
        ''' queued are still processed, and the stored filter stays in place.
        ''' </summary>
        Public Function StopNetworkDiag() As Boolean
            Dim Result As Boolean

            Try
                Result = RemoveResponseType(MsgVIPBeacon)
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Returns True when the type is now registered, including when it already was; returns
        ''' False for an empty type or while communications are closed.
        ''' </summary>
        Private Function AddResponseType(ByVal MsgType As String) As Boolean
            Dim Result As Boolean

            Try
                Result = False

                SyncLock m_MsgTypeLock
                    If m_CommInit And (Len(MsgType) > 0) Then
                        If m_RespMsgTypes Is Nothing Then m_RespMsgTypes = New HashSet(Of String)

                        If m_RespMsgTypes.Contains(MsgType) Then
                            Result = True
                        Else
                            m_RespMsgTypes.Add(MsgType)
                            Result = True
                        End If
                    End If
                End SyncLock

                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' Builds the datagram as the ASCII header padded or cut to HEADER_SIZE bytes, followed by
        ''' the ASCII data. Both strings must be non-empty; otherwise FullBytes is Nothing and the
        ''' result is False. For example, a 20-byte header and a 30-byte data string give an 94-byte
        ''' packet with zeros in bytes 20 through 63.
        ''' </summary>
        Private Function BuildFullMsg(ByVal strHead As String, ByVal strData As String, ByRef FullBytes() As Byte) As Boolean
            Dim ResultOK As Boolean
            Dim MsgBytes() As Byte

            Try
                ResultOK = False
                FullBytes = Nothing
                MsgBytes = Nothing

                If (Len(strHead) > 0) And (Len(strData) > 0) Then
                    Dim HdrBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(strHead)
                    ' ReDim Preserve fills the added bytes with zeros, and a header longer than
                    ' HEADER_SIZE is truncated to it.
                    ReDim Preserve HdrBytes(HEADER_SIZE - 1)
                    MsgBytes = System.Text.Encoding.ASCII.GetBytes(strData)
                    ReDim FullBytes(HEADER_SIZE + MsgBytes.GetLength(0) - 1)
                    Array.Copy(HdrBytes, 0, FullBytes, 0, HEADER_SIZE)
                    Array.Copy(MsgBytes, 0, FullBytes, HEADER_SIZE, MsgBytes.GetLength(0))
                    ResultOK = True
                End If

                Return ResultOK

            Catch ex As Exception
                FullBytes = Nothing
                ErrorLog.WriteException(ex)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Only SetDebugIP has a data layout; every other type yields an empty string, which later
        ''' stops the send.
        ''' </summary>
        Private Function BuildMsgData(ByVal MsgType As VIP_MSG_TYPES, ByVal BoxItem As clsBoxMessage) As String
            Dim Result As String
            Dim MacNum As String
            Dim DebugIP As String

            Try
                Select Case MsgType
                Case VIP_MSG_TYPES.SetDebugIP
                    MacNum = BoxItem.MacNum
                    DebugIP = BoxItem.GetParameter(VIP_MSG_PARAMS.DebugIP)
                    Result = BuildSetDebugData(MacNum, DebugIP)

                Case Else
                    Result = ""
                End Select

                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return ""

            End Try

        End Function

        ''' <summary>
        ''' Joins the five header fields with commas and ends them with a null character, which the
        ''' receiving side uses to find where the header text ends inside its padded area.
        ''' </summary>
        Private Function BuildMsgHeader(ByVal MessageID As String, ByVal VersNum As Integer, ByVal CallID As String, _
                                        ByVal HopCounter As Integer, ByVal Channel As Integer) As String
            Dim Result As String = ""

            Try
                If (Len(MessageID) > 0) Then
                    If Len(CallID) = 0 Then CallID = DEF_CALL_ID
                    ' For example, ID "11002", version 0, call ID "12345", hop 128 and channel 0
                    ' give "11002,0,12345,128,0" followed by a null.
                    Result = MessageID & "," & VersNum & "," & CallID & "," & HopCounter & "," & Channel & vbNullChar
                End If

                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return ""

            End Try

        End Function

        ''' <summary>
        ''' Maps a message type to its packet ID and then builds the string header; unmapped types
        ''' return an empty header.
        ''' </summary>
        Private Function BuildMsgHeader(ByVal MsgType As VIP_MSG_TYPES, ByVal VersNum As Integer, ByVal CallID As String, _
                                        ByVal HopCounter As Integer, ByVal Channel As Integer) As String
            Dim Result As String = ""
            Dim MsgID As String

            Try
                Select Case MsgType
                Case VIP_MSG_TYPES.SetDebugIP
                    MsgID = MsgDebug

                Case Else
                    MsgID = ""

                End Select

                If Len(MsgID) > 0 Then Result = BuildMsgHeader(MsgID, VersNum, CallID, HopCounter, Channel)
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return ""

            End Try

        End Function

        ''' <summary>
        ''' Data for a SetDebugIP command: the box's MAC in colon form, the debug address and this
        ''' object's receive port, comma-separated and null-terminated. Any empty part, or a closed
        ''' port of zero, gives an empty string so the box is skipped.
        ''' </summary>
        Private Function BuildSetDebugData(ByVal MacNum As String, ByVal DebugIP As String) As String
            Dim Result As String = ""
            Dim Port As Integer

            Try
                Port = m_LocalPort

                If (Len(MacNum) > 0) And (Len(DebugIP) > 0) And (Port > 0) Then
                    Result = FixMacForBox(MacNum) & "," & DebugIP & "," & Port & vbNullChar
                End If

                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return ""

            End Try
        End Function

        ''' <summary>
        ''' Empties pending acknowledgments under their lock; a closed queue is left as Nothing.
        ''' </summary>
        Private Function ClearResponseQueue() As Boolean
            Dim Result As Boolean

            Try
                SyncLock m_ResponseLock
                    If m_ResponseQueue IsNot Nothing Then m_ResponseQueue.Clear()
                End SyncLock

                Result = True
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' Empties the registered types without releasing the set, so nothing is queued until a
        ''' type is added again.
        ''' </summary>
        Private Function ClearResponseTypes() As Boolean
            Dim Result As Boolean

            Try
                SyncLock m_MsgTypeLock
                    If m_RespMsgTypes IsNot Nothing Then m_RespMsgTypes.Clear()
                End SyncLock

                Result = True
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' A fresh generator is seeded from the clock on every call; masking the ticks with
        ''' Integer.MaxValue keeps the seed non-negative, so CInt cannot overflow. Next(1,
        ''' Integer.MaxValue) returns 1 through 2147483646, so the result is "0" only when the catch
        ''' branch runs.
        ''' </summary>
        Private Function ComputeCallID() As String
            Dim Result As String
            Dim RndGen As Random

            Try
                RndGen = New Random(CInt(Date.Now.Ticks And Integer.MaxValue))
                Result = CStr(RndGen.Next(1, Integer.MaxValue))
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return DEF_CALL_ID

            End Try

        End Function

        ''' <summary>
        ''' Reads the data after the header area, cuts it at the first null, and splits it on
        ''' commas; it succeeds only when there are at least ExpectedItems fields. For example, data
        ''' "AA:BB,1" with one expected item gives two values and True, while a packet of
        ''' HEADER_SIZE bytes or fewer, or empty data, gives False.
        ''' </summary>
        Private Function ExtractDataValues(ByRef MsgPacket() As Byte, ByVal ExpectedItems As Integer, _
                                           ByRef DataValues() As String) As Boolean
            Dim ResultOK As Boolean
            Dim NullPosition As Integer
            Dim PacketLength As Integer
            Dim NumItems As Integer
            Dim TempStr As String = ""

            Try
                ResultOK = True
                DataValues = Nothing

                If ResultOK Then
                    PacketLength = MsgPacket.GetLength(0)

                    If PacketLength <= HEADER_SIZE Then
                        ResultOK = False
                    End If
                End If

                If ResultOK Then
                    TempStr = System.Text.Encoding.ASCII.GetString(MsgPacket, HEADER_SIZE, PacketLength - HEADER_SIZE)
                    NullPosition = InStr(TempStr, vbNullChar)
                    ' InStr is 1-based, so a null at position 1 leaves the text untouched and a
                    ' null at position 8 keeps the first seven characters.
                    If NullPosition > 1 Then TempStr = Mid(TempStr, 1, NullPosition - 1)
                End If

                If ResultOK Then
                    NumItems = 0
                    If TempStr.Length > 0 Then
                        DataValues = Split(TempStr, ",")
                        NumItems = DataValues.Length
                    End If

                    If NumItems < ExpectedItems Then ResultOK = False
                End If

                Return ResultOK

            Catch ex As ThreadAbortException
                Return False

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Parses up to the first HEADER_SIZE bytes, cuts at the first null and splits on commas,
        ''' requiring at least five fields, which are stored trimmed. For example,
        ''' "492,0,12345,128,0" followed by a null yields packet ID "492" and call ID "12345".
        ''' HeaderInfo is always replaced with a new object, with empty fields when parsing fails.
        ''' </summary>
        Private Function ExtractHeaderInfo(ByRef MsgPacket() As Byte, ByRef HeaderInfo As clsHeaderInfo) As Boolean
            Dim ResultOK As Boolean
            Dim NullPosition As Integer
            Dim PacketLength As Integer

            Try
                ResultOK = False
                HeaderInfo = New clsHeaderInfo

                PacketLength = MsgPacket.GetLength(0)

                If PacketLength > 0 Then
                    If PacketLength > HEADER_SIZE Then PacketLength = HEADER_SIZE

                    Dim PacketText As String = System.Text.Encoding.ASCII.GetString(MsgPacket, 0, PacketLength)

                    If PacketText.Length > 0 Then
                        NullPosition = InStr(PacketText, vbNullChar)
                        If NullPosition > 1 Then PacketText = Mid(PacketText, 1, NullPosition - 1)

                        If PacketText.Length > 0 Then
                            Dim PacketElements() As String = Split(PacketText, ",")

                            If PacketElements.Length >= NUM_HEADER_VALS Then
                                HeaderInfo.PacketID = Trim(PacketElements(0))
                                HeaderInfo.VersNum = Trim(PacketElements(1))
                                HeaderInfo.CallID = Trim(PacketElements(2))
                                HeaderInfo.HopCounter = Trim(PacketElements(3))
                                HeaderInfo.Channel = Trim(PacketElements(4))
                                ResultOK = True
                            End If
                        End If
                    End If
                End If

                Return ResultOK

            Catch ex As ThreadAbortException
                Return ResultOK

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return ResultOK

            End Try

        End Function

        ''' <summary>
        ''' Decodes the whole packet and returns the text before its first comma; it returns an
        ''' empty string when there is no comma, when the comma is the first character, or when the
        ''' packet is Nothing. For example, "493,0,..." yields "493".
        ''' </summary>
        Private Function ExtractPacketID(ByRef MsgPacket() As Byte) As String
            Dim Result As String
            Dim CommaPosition As Integer
            Dim MsgString As String

            Try
                Result = ""

                If MsgPacket IsNot Nothing Then
                    MsgString = System.Text.Encoding.ASCII.GetString(MsgPacket)

                    If Len(MsgString) > 0 Then
                        CommaPosition = InStr(MsgString, ",")
                        If CommaPosition > 1 Then Result = Mid(MsgString, 1, CommaPosition - 1)
                    End If
                End If

                Return Result

            Catch ex As ThreadAbortException
                Return Result

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' Boxes expect colon-separated upper-case MACs, so "aa-bb-cc" becomes "AA:BB:CC".
        ''' </summary>
        Private Function FixMacForBox(ByVal MacNum As String) As String

            Try
                'use upper case with : between byte pairs.   
                MacNum = UCase(Replace(MacNum, "-", ":", 1, -1, CompareMethod.Binary))
                Return MacNum

            Catch ex As Exception
                Return MacNum

            End Try

        End Function

        ''' <summary>
        ''' The reverse of FixMacForBox, giving the dash-separated key form that BoxItems and
        ''' beacons use, so "aa:bb:cc" becomes "AA-BB-CC".
        ''' </summary>
        Private Function FixMacForTool(ByVal MacNum As String) As String

            Try
                'use upper case with - between byte pairs.  
                MacNum = UCase(Replace(MacNum, ":", "-", 1, -1, CompareMethod.Binary))
                Return MacNum

            Catch ex As Exception
                Return MacNum

            End Try

        End Function

        ''' <summary>
        ''' A response matches when either call ID is empty or "0", or when both are exactly equal.
        ''' For example, ("12345", "12345"), ("12345", "0") and ("12345", "") are accepted, while
        ''' ("12345", "99") is rejected.
        ''' </summary>
        Private Function IsValidCallResponse(ByVal SendCallID As String, ByVal RespCallID As String) As Boolean
            Dim Result As Boolean

            Try
                Result = False

                If (Len(SendCallID) = 0) Or (SendCallID = DEF_CALL_ID) Then
                    Result = True

                ElseIf (Len(RespCallID) = 0) Or (RespCallID = DEF_CALL_ID) Then
                    Result = True

                ElseIf StrComp(SendCallID, RespCallID, CompareMethod.Binary) = 0 Then
                    Result = True
                End If

                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' Called by the receive thread for every datagram; an empty ID or a closed type set
        ''' returns False, so the packet is dropped.
        ''' </summary>
        Private Function IsValidResponseType(ByVal MsgType As String) As Boolean
            Dim Result As Boolean

            Try
                Result = False

                If Len(MsgType) > 0 Then
                    SyncLock m_MsgTypeLock
                        If (m_RespMsgTypes IsNot Nothing) AndAlso m_RespMsgTypes.Contains(MsgType) Then
                            Result = True
                        End If
                    End SyncLock
                End If

                Return Result

            Catch ex As ThreadAbortException
                Return False

            Catch ex As Exception
                If Not m_Disposed Then ErrorLog.WriteException(ex)
                Return Result

            End Try

        End Function

        ''' <summary>
        ''' Turns one beacon into a clsBeaconItem and raises BeaconPresent when its translated
        ''' device type passes the filter. The packet must carry the beacon ID and at least
        ''' NUM_BASE_BEACON_VALS data fields, whose first field must be "0" or "1". Fields 15, 16
        ''' and 17 are optional: for example, a beacon with 16 fields gets a platform revision but
        ''' an empty debug address and build 0. It returns False for rejected packets; a beacon
        ''' dropped by the filter still returns True.
        ''' </summary>
        Private Function ProcessBeaconPacket(ByVal MsgPacket() As Byte) As Boolean
            Dim ResultOK As Boolean
            Dim MacNum As String
            Dim DevType As Integer
            Dim SoftMajor As Integer
            Dim SoftMinor As Integer
            Dim SoftBuild As Integer
            Dim MsgType As BeaconMsgTypes
            Dim FilterPass As Boolean
            Dim DataCount As Integer
            Dim MsgElements() As String = Nothing
            Dim NewDevInfo As clsBeaconItem

            Try
                ResultOK = True

                If ExtractPacketID(MsgPacket) = MsgVIPBeacon Then
                    MsgType = BeaconMsgTypes.VIPDevice
                    DataCount = NUM_BASE_BEACON_VALS
                Else
                    ResultOK = False
                End If

                If ResultOK Then
                    If Not ExtractDataValues(MsgPacket, DataCount, MsgElements) Then
                        ResultOK = False
                    End If
                End If

                If ResultOK Then
                    ' The first field becomes CommType, so only these two values are accepted.
                    If MsgElements(0) <> CStr(0) AndAlso MsgElements(0) <> CStr(1) Then
                        ResultOK = False
                    End If
                End If

                If ResultOK Then
                    MacNum = Trim(FixMacForTool(MsgElements(7)))
                    DevType = CInt(Val(MsgElements(3)))
                    SoftMajor = CInt(Val(MsgElements(5)))
                    SoftMinor = CInt(Val(MsgElements(6)))

                    ' SoftBuild stays 0 when the 18th field is absent, and it is passed to the
                    ' device-type translation below together with the major and minor versions.
                    If MsgElements.Length >= 18 Then SoftBuild = CInt(Val(MsgElements(17)))

                    If String.IsNullOrWhiteSpace(MacNum) Then
                        ResultOK = False
                    Else
                        FilterPass = True

                        ' The filter is compared with this translated type, not the raw value in
                        ' the packet.
                        DevType = clsDeviceInfo.TranslateDeviceType(DevType, SoftMajor, SoftMinor, SoftBuild)

                        SyncLock m_FilterLock
                            ' A null or empty filter lets every device through; otherwise only
                            ' listed device types pass.
                            If (m_BeaconFilter IsNot Nothing) AndAlso
                                (m_BeaconFilter.Count > 0) AndAlso
                                Not m_BeaconFilter.Contains(DevType) Then
                                FilterPass = False
                            End If
                        End SyncLock

                        If FilterPass Then
                            NewDevInfo = New clsBeaconItem
                            NewDevInfo.MsgType = MsgType
                            NewDevInfo.CommType = CType(Val(MsgElements(0)), BeaconCommTypes)
                            NewDevInfo.IPAddr = Trim(MsgElements(1))
                            NewDevInfo.BoxName = Trim(MsgElements(2))
                            NewDevInfo.DevType = DevType
                            NewDevInfo.Channels = CInt(Val(MsgElements(4)))
                            NewDevInfo.SoftwareMajor = SoftMajor
                            NewDevInfo.SoftwareMinor = SoftMinor
                            NewDevInfo.SoftwareBuild = SoftBuild
                            NewDevInfo.MacNum = MacNum
                            NewDevInfo.ToolVersMajor = CInt(Val(MsgElements(8)))
                            NewDevInfo.ToolVersMinor = CInt(Val(MsgElements(9)))
                            NewDevInfo.RevString = Trim(MsgElements(10))
                            NewDevInfo.NetMask = Trim(MsgElements(11))
                            NewDevInfo.Gateway = Trim(MsgElements(12))
                            NewDevInfo.SetupPort = CInt(Val(MsgElements(13)))
                            NewDevInfo.SetupMcast = Trim(MsgElements(14))

                            If MsgElements.Length >= 16 Then
                                NewDevInfo.PlatformRev = Trim(MsgElements(15))
                            Else
                                NewDevInfo.PlatformRev = ""
                            End If

                            If MsgElements.Length >= 17 Then
                                NewDevInfo.DebugIP = Trim(MsgElements(16))
                            Else
                                NewDevInfo.DebugIP = ""
                            End If

                            ' Checked again here because CloseCommunications may have started
                            ' while this beacon was being parsed.
                            If Not m_Stopped Then
                                RaiseEvent BeaconPresent(Me, New BeaconEventArgs(NewDevInfo))
                            End If
                        End If
                    End If
                End If

                Return ResultOK

            Catch ex As ThreadAbortException
                Return False

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Body of the processing thread: it sleeps in WaitAny until the stop or data signal fires,
        ''' then drains the receive queue and hands each beacon to ProcessBeaconPacket. It exits
        ''' when m_Stopped is set, and any exception, including an abort, ends the thread without
        ''' logging.
        ''' </summary>
        Private Sub ProcessReceiveQueue()
            Dim WaitResult As Integer
            Dim PacketID As String = ""
            Dim MsgPacket() As Byte = Nothing
            Dim WaitHandles(1) As WaitHandle
            Dim ReceiveItem As clsMsgReceived = Nothing

            Try
                WaitHandles(0) = m_StopSignal
                WaitHandles(1) = m_DataSignal

                Do Until m_Stopped
                    ' WaitAny returns the index of the signalled handle; 0 is stop, and only 1
                    ' leads to draining.
                    WaitResult = WaitHandle.WaitAny(WaitHandles)

                    If (Not m_Stopped) And (WaitResult = 1) Then
                        If (m_ReceiveQueue IsNot Nothing) AndAlso (m_ReceiveQueue.Count > 0) Then

                            ' The loop drains everything queued, because the auto-reset signal
                            ' fires once for possibly several enqueues.
                            Do While (Not m_Stopped) And (m_ReceiveQueue.Count > 0)
                                MsgPacket = Nothing
                                ReceiveItem = Nothing

                                SyncLock m_ReceiveLock
                                    If m_ReceiveQueue.Count > 0 Then
                                        ReceiveItem = m_ReceiveQueue.Dequeue()
                                    End If
                                End SyncLock

                                If ReceiveItem IsNot Nothing Then
                                    PacketID = ReceiveItem.PacketID
                                    MsgPacket = ReceiveItem.MsgPacket

                                    If (Not m_Stopped) And (MsgPacket IsNot Nothing) And (Len(PacketID) > 0) Then
                                        If PacketID = MsgVIPBeacon Then
                                            ProcessBeaconPacket(MsgPacket)
                                        End If
                                    End If
                                End If
                            Loop
                        End If
                    End If
                Loop

            Catch ex As ThreadAbortException

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Body of the receive thread: it blocks on the receive socket, keeps only datagrams whose
        ''' packet ID is registered, and routes acknowledgments to the response queue and all other
        ''' registered types to the receive queue. Socket errors are absorbed and the loop retries,
        ''' so it ends only when m_Stopped is set or the thread is aborted.
        ''' </summary>
        Private Sub ReceivePackets()
            Dim PacketID As String          'cmd type to process
            Dim RecPacket() As Byte
            Dim RemoteGroup As IPEndPoint
            Dim ReceiveItem As clsMsgReceived = Nothing

            Try
                RemoteGroup = New IPEndPoint(IPAddress.Any, m_LocalPort)

                'this is the main program loop
                Do Until m_Stopped
                    RecPacket = Nothing

                    Try
                        ' When CloseCommunications closes the socket, this call throws and the
                        ' loop sees m_Stopped on its next check.
                        RecPacket = m_RecClient.Receive(RemoteGroup)
                    Catch ex As SocketException
                        If Not m_Stopped Then Thread.Sleep(1)
                    End Try

                    ' Datagrams that arrive before initialization completes, or after buffering is
                    ' switched off, are read and discarded.
                    If (Not m_Stopped) And (m_BufferPackets) And (RecPacket IsNot Nothing) Then
                        PacketID = ExtractPacketID(RecPacket)

                        If IsValidResponseType(PacketID) Then
                            ReceiveItem = New clsMsgReceived
                            ReceiveItem.PacketID = PacketID
                            ' The queued item keeps its own copy of the received bytes.
                            ReceiveItem.MsgPacket = CType(RecPacket.Clone, Byte())
                            ReceiveItem.MsgSource = RemoteGroup
                            ReceiveItem.MsgDateTime = Date.Now

                            ' Acknowledgments are polled by SendMessageToDevices, so they are
                            ' enqueued without setting the data signal.
                            If PacketID = MsgACK Then
                                SyncLock m_ResponseLock
                                    If m_ResponseQueue IsNot Nothing Then
                                        m_ResponseQueue.Enqueue(ReceiveItem)
                                    End If
                                End SyncLock
                            Else
                                SyncLock m_ReceiveLock
                                    ' Conditions are checked again under the lock so nothing is
                                    ' enqueued while CloseCommunications releases the queue.
                                    If (m_ReceiveQueue IsNot Nothing) AndAlso ((Not m_Stopped) And (m_BufferPackets)) Then
                                        m_ReceiveQueue.Enqueue(ReceiveItem)
                                        m_DataSignal.Set()
                                    End If
                                End SyncLock
                            End If
                        End If
                    End If
                Loop

            Catch ex As ThreadAbortException

            Catch ex As Exception
                ErrorLog.WriteException(ex)

            End Try

        End Sub

        ''' <summary>
        ''' Removing a type that is not registered, or doing so while closed, still returns True.
        ''' </summary>
        Private Function RemoveResponseType(ByVal MsgType As String) As Boolean
            Dim Result As Boolean

            Try
                SyncLock m_MsgTypeLock
                    If m_RespMsgTypes IsNot Nothing Then m_RespMsgTypes.Remove(MsgType)
                End SyncLock

                Result = True
                Return Result

            Catch ex As Exception
                ErrorLog.WriteException(ex)
                Return Result

            End Try
        End Function

#End Region

#Region "Private Classes"

        ''' <summary>
        ''' The five header fields in the order ExtractHeaderInfo reads them, kept as trimmed
        ''' strings; they start empty so a failed parse compares as no match.
        ''' </summary>
        Private Class clsHeaderInfo
            Public Property PacketID As String
            Public Property VersNum As String
            Public Property CallID As String
            Public Property HopCounter As String
            Public Property Channel As String

            Public Sub New()
                PacketID = ""
                VersNum = ""
                CallID = ""
                HopCounter = ""
                Channel = ""
            End Sub

        End Class

        ''' <summary>
        ''' One datagram accepted by the receive thread: its packet ID, its own copy of the bytes,
        ''' the sender endpoint and the local time it arrived.
        ''' </summary>
        Private Class clsMsgReceived
            Public Property PacketID As String
            Public Property MsgPacket() As Byte()
            Public Property MsgSource As IPEndPoint
            Public Property MsgDateTime As Date

            Public Sub New()
                PacketID = ""
                MsgPacket = Nothing
                MsgSource = Nothing
                MsgDateTime = Date.MinValue
            End Sub

        End Class

#End Region

    End Class

End Namespace
