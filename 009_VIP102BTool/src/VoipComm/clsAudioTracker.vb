Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace VoipComm
''' <summary>
''' Counts the RTP audio packets of the pages being tracked. It listens on the paging audio
''' address and port (shared with other listeners of that port), reads the SSRC of every packet
''' and counts the packets of each SSRC started with StartTrackSSRC. PacketCountChanged reports a
''' changed count at most every COUNT_EVENT_MS per SSRC, on the receiving thread.
''' </summary>
Friend Class clsAudioTracker
    Implements IDisposable

    ''' <summary>
    ''' Carries the SSRC in the numeric form of the RTP header and the count reached at the moment
    ''' of the report; because reports are throttled, the live count may already be higher when a
    ''' handler sees it.
    ''' </summary>
    Public Class PacketEventArgs
        Inherits EventArgs

        Public Property SSRC As UInt32
        Public Property PacketCount As Integer

        Public Sub New(ByVal SSRCValue As UInt32, ByVal Count As Integer)
            SSRC = SSRCValue
            PacketCount = Count
        End Sub
    End Class

    ''' <summary>
    ''' Raised from ReceiveLoop after m_Lock is released, so a handler can call StartTrackSSRC or
    ''' StopTrackSSRC; it runs on the receive thread, so a handler that touches controls has to
    ''' marshal itself.
    ''' </summary>
    Public Event PacketCountChanged(ByVal sender As Object, ByVal e As PacketEventArgs)

    ''' <summary>
    ''' The fixed RTP header: flags and version, payload type, 16-bit sequence, 32-bit timestamp,
    ''' then the 32-bit SSRC in bytes 8 to 11. Shorter datagrams are skipped.
    ''' </summary>
    Private Const RTP_HEADER_SIZE As Integer = 12
    ''' <summary>
    ''' Compared with the top two bits of the first byte; a first byte of &amp;H80 gives &amp;H80
    ''' &gt;&gt; 6 = 2 and passes.
    ''' </summary>
    Private Const RTP_VERSION As Integer = 2
    ''' <summary>
    ''' Packets that arrive between two reports are still counted; the counts not yet reported are
    ''' only seen through StopTrackSSRC.
    ''' </summary>
    Private Const COUNT_EVENT_MS As Integer = 500
    Private Const STOP_TIMEOUT As Integer = 1000

    ''' <summary>
    ''' PacketCount is the live count and ReportedCount the count at the last report. LastReport is
    ''' an m_Clock time that starts at 0, so the first packet reports at once if the tracker has
    ''' existed for at least COUNT_EVENT_MS.
    ''' </summary>
    Private Class clsTrackItem
        Public PacketCount As Integer
        Public ReportedCount As Integer
        Public LastReport As Long
    End Class

    Private m_Disposed As Boolean
    Private m_Client As UdpClient = Nothing
    Private m_Thread As Thread = Nothing
    Private m_Group As IPAddress = Nothing
    ''' <summary>
    ''' Read by the receive thread without the lock. StopTracking sets it before closing the socket,
    ''' so the exception that Receive then throws ends the loop instead of being retried.
    ''' </summary>
    Private m_Stopped As Boolean = True
    Private ReadOnly m_Lock As New Object
    ''' <summary>
    ''' Keyed by the SSRC as a decimal string, the form the paging messages carry.
    ''' </summary>
    Private m_Tracked As New Dictionary(Of String, clsTrackItem)
    ''' <summary>
    ''' One clock for every item, so all LastReport values compare on the same scale.
    ''' </summary>
    Private m_Clock As Stopwatch = Stopwatch.StartNew

    ''' <summary>
    ''' Opens the audio port and, for a multicast address, joins it on the LocalIP interface.
    ''' </summary>
    Public Function StartTracking(ByVal LocalIP As IPAddress, ByVal AudioAddr As String, ByVal AudioPort As Integer) As Boolean
        Dim Group As IPAddress = Nothing
        Dim Result As Boolean

        Try
            ' Drops any earlier socket and group membership first, so the same port can be bound
            ' again on a restart.
            StopTracking()
            If AudioPort > 0 Then
                m_Client = New UdpClient()
                ' Set before Bind, so that other sockets on this machine can also bind the paging
                ' port.
                m_Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                ' Bound on every interface; LocalIP only chooses the interface that joins the
                ' multicast group.
                m_Client.Client.Bind(New IPEndPoint(IPAddress.Any, AudioPort))
                ' Only IPv4 addresses with a first byte from 224 to 239 are joined, for example
                ' 239.1.1.1. A unicast or broadcast address only listens on the port.
                If IPAddress.TryParse(Trim(AudioAddr), Group) AndAlso (Group.AddressFamily = AddressFamily.InterNetwork) AndAlso
                   (Group.GetAddressBytes()(0) >= 224) AndAlso (Group.GetAddressBytes()(0) <= 239) Then
                    If (LocalIP Is Nothing) OrElse LocalIP.Equals(IPAddress.Any) Then
                        m_Client.JoinMulticastGroup(Group)
                    Else
                        m_Client.JoinMulticastGroup(Group, LocalIP)
                    End If
                    ' Remembered so that StopTracking drops exactly this membership.
                    m_Group = Group
                End If
                ' Cleared before the thread starts, otherwise ReceiveLoop would end at its first
                ' check.
                m_Stopped = False
                m_Thread = New Thread(AddressOf ReceiveLoop)
                m_Thread.IsBackground = True
                m_Thread.Name = "clsAudioTracker receive"
                m_Thread.Start()
                Result = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Closes whatever was opened before the failure; Result stays False.
            StopTracking()
        End Try

        ' Also False when AudioPort is 0 or negative, in which case nothing is opened.
        Return Result
    End Function

    Public Sub StopTracking()
        Try
            m_Stopped = True
            If m_Client IsNot Nothing Then
                Try
                    ' A failed drop is ignored, so that the socket still gets closed.
                    If m_Group IsNot Nothing Then m_Client.DropMulticastGroup(m_Group)
                Catch ex As Exception
                End Try
                ' Closing the socket wakes the Receive call that blocks in the receive thread.
                m_Client.Close()
            End If
            ' The receive thread is never joined from itself, which would wait on itself. The wait
            ' is limited to STOP_TIMEOUT.
            If (m_Thread IsNot Nothing) AndAlso (m_Thread IsNot Thread.CurrentThread) Then m_Thread.Join(STOP_TIMEOUT)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared even when closing threw, so the next StartTracking begins with no socket and
            ' no group.
            m_Client = Nothing
            m_Thread = Nothing
            m_Group = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts counting the packets of a page; an SSRC already tracked keeps its count.
    ''' </summary>
    Public Sub StartTrackSSRC(ByVal SSRC As String)
        SyncLock m_Lock
            ' A duplicate start keeps the count already reached.
            If Not m_Tracked.ContainsKey(SSRC) Then m_Tracked.Add(SSRC, New clsTrackItem)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stops counting and returns the number of packets counted (0 when it was not tracked).
    ''' </summary>
    Public Function StopTrackSSRC(ByVal SSRC As String) As Integer
        Dim Count As Integer
        SyncLock m_Lock
            If m_Tracked.ContainsKey(SSRC) Then
                ' The count is read and the SSRC removed under one lock, so no packet can be
                ' counted between the two steps.
                Count = m_Tracked(SSRC).PacketCount
                m_Tracked.Remove(SSRC)
            End If
        End SyncLock
        Return Count
    End Function

    Public Sub ClearAll()
        SyncLock m_Lock
            m_Tracked.Clear()
        End SyncLock
    End Sub

    Private Sub ReceiveLoop()
        Dim Remote As New IPEndPoint(IPAddress.Any, 0)
        ' A local copy of the socket, so the loop keeps a reference to it after StopTracking sets
        ' m_Client to Nothing. Closing the socket still reaches it.
        Dim Client As UdpClient = m_Client
        Dim Packet() As Byte
        Dim SSRC As UInt32
        Dim Key As String
        Dim Item As clsTrackItem
        Dim Report As Boolean

        Do Until m_Stopped
            Packet = Nothing
            Try
                ' Blocks until a datagram comes; Remote is overwritten with the sender.
                Packet = Client.Receive(Remote)
            Catch ex As ObjectDisposedException
                ' The socket was closed by StopTracking.
                Exit Do
            Catch ex As SocketException
                ' Other socket errors are retried after a short pause; once stopped, the loop
                ' condition ends the loop.
                If Not m_Stopped Then Thread.Sleep(1)
            Catch ex As Exception
                Exit Do
            End Try

            If (Not m_Stopped) AndAlso (Packet IsNot Nothing) AndAlso (Packet.Length >= RTP_HEADER_SIZE) AndAlso
               ((Packet(0) >> 6) = RTP_VERSION) Then
                ' The SSRC is read big-endian: bytes 00 00 01 02 give 258, and the key "258"
                ' matches the decimal form carried by the paging messages.
                SSRC = (CUInt(Packet(8)) << 24) Or (CUInt(Packet(9)) << 16) Or (CUInt(Packet(10)) << 8) Or CUInt(Packet(11))
                Key = CStr(SSRC)
                Report = False
                Item = Nothing
                SyncLock m_Lock
                    If m_Tracked.TryGetValue(Key, Item) Then
                        Item.PacketCount += 1
                        ' Throttles the reports per SSRC. With LastReport at 1000 ms, a packet at
                        ' 1300 ms is counted but not reported, and one at 1500 ms is reported.
                        If m_Clock.ElapsedMilliseconds - Item.LastReport >= COUNT_EVENT_MS Then
                            Item.LastReport = m_Clock.ElapsedMilliseconds
                            Item.ReportedCount = Item.PacketCount
                            Report = True
                        End If
                    End If
                End SyncLock
                ' Raised outside the lock, with the count copied while the lock was held.
                If Report Then RaiseEvent PacketCountChanged(Me, New PacketEventArgs(SSRC, Item.ReportedCount))
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Later calls do nothing; stopping also clears every tracked SSRC.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_Disposed Then
            m_Disposed = True
            StopTracking()
            ClearAll()
        End If
    End Sub

End Class
End Namespace
