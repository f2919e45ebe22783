Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace VoipComm
''' <summary>
''' Makes a page: sends the page start message to every target (a group on the paging control
''' address, or a device channel at the device's address on the control port), streams the audio
''' file as RTP to the audio address, then sends the page stop message. Repeat pages start again
''' after the repeat interval, continuous pages loop the audio until stopped. A text page goes out
''' with the audio page. Control messages are encrypted with each target's key when it has one.
''' Audio files: .wav (PCM or u-law, made 8 kHz mono u-law), .raw (8 kHz u-law) and .g722; other
''' formats, and audio processing, need the external converter (ffmpeg).
''' Events are raised on the thread that runs SendVoipPage.
''' </summary>
Friend Class clsUDPAudio
    Implements IDisposable

#Region "Types"
    ''' <summary>
    ''' The result of LoadAudioFile. FileLoaded means Audio holds data; FileError means an
    ''' unreadable file or broken WAVE chunks; BadSize means an empty result; BadFormat means an
    ''' unsupported type with no converter; ConvertError means the converter run failed.
    ''' </summary>
    Public Enum FileCodes
        Unknown = 0
        FileLoaded
        FileError
        BadSize
        BadFormat
        ConvertError
    End Enum

    Public Delegate Function SendVoipPageDelegate(ByRef Settings As VoipPageSettings, ByRef FileCode As FileCodes,
                                                  ByRef ResultMsg As String) As Boolean
#End Region

#Region "Events"
    Public Event PageStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event PageStopped(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Reports the seconds of audio sent so far and the total seconds of the file.
    ''' </summary>
    Public Event PageProgress(ByVal sender As Object, ByVal e As PageProgressArgs)
    ''' <summary>
    ''' Counts down the seconds left before the next round of a repeat page.
    ''' </summary>
    Public Event RepeatStatus(ByVal sender As Object, ByVal e As PageRepeatArgs)
#End Region

#Region "Constants"
    Private Const SAMPLE_RATE As Integer = 8000
    Private Const PACKET_MS As Integer = 20
    ''' <summary>
    ''' 8000 × 20 \ 1000 = 160 bytes per packet. This is one byte per sample for u-law, and 64
    ''' kbit/s G.722 is also 8000 bytes per second.
    ''' </summary>
    Private Const PACKET_BYTES As Integer = SAMPLE_RATE * PACKET_MS \ 1000    '8-bit u-law and 64 kbit/s G.722 alike
    ''' <summary>
    ''' 1000 \ 20 = 50 packets per second of audio.
    ''' </summary>
    Private Const PACKETS_PER_SEC As Integer = 1000 \ PACKET_MS
    Private Const RTP_HEADER_SIZE As Integer = 12
    ''' <summary>
    ''' The static RTP payload types for PCMU (0) and G.722 (9).
    ''' </summary>
    Private Const PT_PCMU As Byte = 0
    Private Const PT_G722 As Byte = 9
    ''' <summary>
    ''' Sleeps are kept to 50 ms at most, so a stop or seek is noticed within about that time.
    ''' </summary>
    Private Const WAIT_SLICE_MS As Integer = 50
    Private Const CONVERTER_NAME As String = "ffmpeg"
    Private Const CONVERT_TIMEOUT_MS As Integer = 60000
    Private Const DISPOSE_WAIT_MS As Integer = 2000
#End Region

#Region "Variables"
    Private m_Disposed As Boolean
    ''' <summary>
    ''' Locked on itself in SendControl and in Dispose, so the encryptors are not disposed while a
    ''' packet is being encrypted.
    ''' </summary>
    Private m_Crypto As New EncryptionManager
    ''' <summary>
    ''' Held for the whole of SendVoipPage, so each instance runs one page at a time and a second
    ''' call waits for the first to end.
    ''' </summary>
    Private ReadOnly m_PageLock As New Object
    ''' <summary>
    ''' Guards m_Items and the start and stop sends, so AddItemToPage and RemoveItemFromPage from
    ''' other threads never interleave with the send loops.
    ''' </summary>
    Private ReadOnly m_ItemLock As New Object
    ''' <summary>
    ''' AddItemToPage and RemoveItemFromPage act only while this is True.
    ''' </summary>
    Private m_Active As Boolean
    ''' <summary>
    ''' Set from other threads without a lock and polled by the page thread.
    ''' </summary>
    Private m_StopRequest As Boolean
    ''' <summary>
    ''' -1 means no seek is pending; StreamAudio sets it back to -1 once it uses the value.
    ''' </summary>
    Private m_SeekSecs As Integer = -1
    ''' <summary>
    ''' Opened for each page and closed when the page ends.
    ''' </summary>
    Private m_Client As UdpClient = Nothing
    Private m_ControlEP As IPEndPoint = Nothing
    ''' <summary>
    ''' Keyed by GetItemKey, so each group or device channel is paged only once.
    ''' </summary>
    Private m_Items As New Dictionary(Of String, VoipAudioItem)
    Private m_Settings As VoipPageSettings = Nothing
    Private m_PageInfo As AudioPageInfo = Nothing
    Private m_CodecTag As String = ""
    ''' <summary>
    ''' Renewed for every round, so each repeat is a separate stream. The same value goes into the
    ''' RTP packets and the start and stop messages.
    ''' </summary>
    Private m_SSRC As UInt32
    Private m_TextPage As Boolean
    ''' <summary>
    ''' Shared by all instances and locked when used, because one Random must not be used by several
    ''' threads at once.
    ''' </summary>
    Private Shared s_Rand As New Random
#End Region

#Region "Properties"
    ''' <summary>
    ''' With 0 the multicast TTL is left at the system default.
    ''' </summary>
    Public Property TTL As Integer = 0
    ''' <summary>
    ''' True when the page uses an alternate audio address; the start message then tells the
    ''' devices the audio address and port.
    ''' </summary>
    Public Property AltAudioAddr As Boolean = False
    Public Property AudioAddr As String = ""
    Public Property AudioPort As Integer = 0
    Public Property ControlAddr As String = ""
    Public Property ControlPort As Integer = 0
    ''' <summary>
    ''' The interface pages go out on; Nothing or Any lets the system choose.
    ''' </summary>
    Public Property LocalIP As IPAddress = Nothing
#End Region

#Region "Constructors and Destructor"
    Public Sub New(ByVal EncryptKeys As List(Of String))
        Try
            If EncryptKeys IsNot Nothing Then
                ' Blank keys and duplicate keys are dropped before the encryptors are built. A
                ' failure here is only traced.
                m_Crypto.CreateEncryptors(EncryptKeys.Where(Function(k) Not String.IsNullOrWhiteSpace(k)).Distinct.ToList)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not m_Disposed Then
                m_Disposed = True
                StopActiveCommand()
                'a running page sees the stop and sends its stop messages; wait a little for
                'that (not forever: page events may be waiting for the caller's thread)
                Dim PageEnded As Boolean = Monitor.TryEnter(m_PageLock, DISPOSE_WAIT_MS)
                Try
                    ' Disposed under its own lock, either after the running page has ended or
                    ' after the wait has run out.
                    SyncLock m_Crypto
                        m_Crypto.Dispose()
                    End SyncLock
                Finally
                    ' Releases m_PageLock only when TryEnter actually took it.
                    If PageEnded Then Monitor.Exit(m_PageLock)
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' True when the external converter is found beside the program or on the PATH.
    ''' </summary>
    Public Function AudioConverterInstalled() As Boolean
        Return Not String.IsNullOrEmpty(FindConverter())
    End Function

    ''' <summary>
    ''' Makes the page described by Settings and returns when it has ended (or was stopped).
    ''' FileCode tells how the audio file loaded; ResultMsg explains a failure that is not a file
    ''' problem. Returns True when every message went out.
    ''' </summary>
    Public Function SendVoipPage(ByRef Settings As VoipPageSettings, ByRef FileCode As FileCodes, ByRef ResultMsg As String) As Boolean
        Dim Result As Boolean
        Dim Audio() As Byte = Nothing
        Dim IsG722 As Boolean
        Dim CtlAddr As IPAddress = Nothing
        Dim AudAddr As IPAddress = Nothing
        Dim AudioEP As IPEndPoint = Nothing

        ' The outputs are set first, so every early return leaves defined values.
        FileCode = FileCodes.Unknown
        ResultMsg = ""
        If Settings Is Nothing Then Return False

        SyncLock m_PageLock
            Try
                ' Cleared at the start of each page, so a stop or seek requested before this point
                ' is dropped.
                m_StopRequest = False
                m_SeekSecs = -1

                ' Without an audio file the page carries only control messages (and a text page)
                ' and lasts as long as WaitForPageEnd allows.
                If Not String.IsNullOrWhiteSpace(Settings.AudioFileName) Then
                    FileCode = LoadAudioFile(Trim(Settings.AudioFileName), Settings.AudioProcess, Audio, IsG722)
                    ' The file is checked before the addresses, so a file problem shows in
                    ' FileCode while ResultMsg stays "".
                    If FileCode <> FileCodes.FileLoaded Then Return False
                    If (Not IPAddress.TryParse(Trim(AudioAddr), AudAddr)) OrElse (AudioPort <= 0) Then
                        ResultMsg = "The audio address or port is not valid"
                        Return False
                    End If
                    AudioEP = New IPEndPoint(AudAddr, AudioPort)
                End If
                If (Not IPAddress.TryParse(Trim(ControlAddr), CtlAddr)) OrElse (ControlPort <= 0) Then
                    ResultMsg = "The control address or port is not valid"
                    Return False
                End If

                m_Client = OpenClient()
                m_ControlEP = New IPEndPoint(CtlAddr, ControlPort)
                m_Settings = Settings
                m_PageInfo = Settings.GetAudioPageInfo()
                ' The codec tag in the start and stop messages follows the file type.
                m_CodecTag = If(IsG722, G722_CODEC_TAG, G711_CODEC_TAG)
                ' A text page goes out only when it has at least one area.
                m_TextPage = (Settings.TextSettings IsNot Nothing) AndAlso (Settings.TextSettings.AreaValues.Count > 0)
                SyncLock m_ItemLock
                    m_Items.Clear()
                    For Each Item As VoipAudioItem In Settings.AudioItemList
                        ' Only targets with AllowPage are taken; a later target with the same key
                        ' replaces an earlier one.
                        If Item.AllowPage Then m_Items(GetItemKey(Item)) = Item
                    Next
                End SyncLock

                ' Starts as True and any failed send makes it False, but the page still goes on.
                Result = True
                m_Active = True
                Do
                    SyncLock m_ItemLock
                        ' A new SSRC is made under the item lock, so a target added during this
                        ' round gets the same SSRC as the loop uses.
                        m_SSRC = NewSSRC()
                        For Each Item As VoipAudioItem In m_Items.Values
                            If Not SendStart(Item) Then Result = False
                        Next
                    End SyncLock
                    RaiseEvent PageStarted(Me, EventArgs.Empty)

                    If Audio IsNot Nothing Then
                        If Not StreamAudio(Audio, If(IsG722, PT_G722, PT_PCMU), AudioEP,
                                           Settings.PageMode = CommEnums.VoipPageModes.PageContinuous) Then Result = False
                    Else
                        WaitForPageEnd(Settings)
                    End If

                    ' The stop messages go out even after a stop request, because the request only
                    ' ends the stream or the wait.
                    SyncLock m_ItemLock
                        For Each Item As VoipAudioItem In m_Items.Values
                            If Not SendStop(Item) Then Result = False
                        Next
                    End SyncLock
                    RaiseEvent PageStopped(Me, EventArgs.Empty)

                    ' With PageRepeat and a RepeatInterval of 5, RepeatStatus reports 5, 4, 3, 2,
                    ' 1 about a second apart, then the next round begins; a stop ends the
                    ' countdown within one wait slice.
                    If m_StopRequest OrElse (Settings.PageMode <> CommEnums.VoipPageModes.PageRepeat) Then Exit Do
                    For Remaining As Integer = Settings.RepeatInterval To 1 Step -1
                        If m_StopRequest Then Exit For
                        RaiseEvent RepeatStatus(Me, New PageRepeatArgs(Remaining))
                        WaitOrStop(1000)
                    Next
                Loop Until m_StopRequest

                If Not Result Then ResultMsg = "Not every page message could be sent"
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Result = False
            Finally
                ' Cleared first, so a target added from now on is refused; the item list is then
                ' emptied and the socket closed.
                m_Active = False
                SyncLock m_ItemLock
                    m_Items.Clear()
                End SyncLock
                If m_Client IsNot Nothing Then
                    m_Client.Close()
                    m_Client = Nothing
                End If
            End Try
        End SyncLock

        Return Result
    End Function

    ''' <summary>
    ''' Moves the running audio to Seconds from its start.
    ''' </summary>
    Public Sub SetSeekPosition(ByVal Seconds As Integer)
        ' Negative values are ignored. StreamAudio takes the value on its next pass: 3 seconds
        ' becomes packet 150. A value past the end ends the audio, or restarts it on a continuous
        ' page.
        If Seconds >= 0 Then m_SeekSecs = Seconds
    End Sub

    ''' <summary>
    ''' Ends the running page (its stop message still goes out) and any repeat.
    ''' </summary>
    Public Sub StopActiveCommand()
        ' Only sets the flag; the page thread sees it within one wait slice or one packet.
        m_StopRequest = True
    End Sub

    ''' <summary>
    ''' Adds a target to the running page and sends it the page start.
    ''' </summary>
    Public Sub AddItemToPage(ByVal Item As VoipAudioItem)
        Try
            If Item Is Nothing Then Exit Sub
            SyncLock m_ItemLock
                ' Only while a page runs; a target that is already in the page is not sent the
                ' start again. It gets the current SSRC.
                If m_Active AndAlso Not m_Items.ContainsKey(GetItemKey(Item)) Then
                    m_Items.Add(GetItemKey(Item), Item)
                    SendStart(Item)
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the page stop to a target and takes it out of the running page.
    ''' </summary>
    Public Sub RemoveItemFromPage(ByVal Item As VoipAudioItem)
        Dim Key As String
        Try
            If Item Is Nothing Then Exit Sub
            Key = GetItemKey(Item)
            SyncLock m_ItemLock
                ' The stop is sent while the target is still in the list, then it is removed, all
                ' under one lock.
                If m_Active AndAlso m_Items.ContainsKey(Key) Then
                    SendStop(m_Items(Key))
                    m_Items.Remove(Key)
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Private Methods - messages"
    ''' <summary>
    ''' Channel 2 of a device gives its MacNum &amp; ",2"; a group gives its dial code.
    ''' </summary>
    Private Shared Function GetItemKey(ByVal Item As VoipAudioItem) As String
        If Item.AudioType = CommEnums.AudioPageTypes.Channel Then
            Return Item.MacNum & "," & CStr(Item.Channel)
        Else
            Return Item.DialCode
        End If
    End Function

    ''' <summary>
    ''' Four random bytes read as one unsigned value. StreamAudio also uses it for its first
    ''' sequence number and timestamp.
    ''' </summary>
    Private Shared Function NewSSRC() As UInt32
        Dim Bytes(3) As Byte
        SyncLock s_Rand
            s_Rand.NextBytes(Bytes)
        End SyncLock
        Return BitConverter.ToUInt32(Bytes, 0)
    End Function

    Private Function OpenClient() As UdpClient
        Dim Client As UdpClient
        If (LocalIP IsNot Nothing) AndAlso Not LocalIP.Equals(IPAddress.Any) Then
            ' Bound to LocalIP with any free port, and multicast is sent out through that
            ' interface.
            Client = New UdpClient(New IPEndPoint(LocalIP, 0))
            Client.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface, LocalIP.GetAddressBytes())
        Else
            Client = New UdpClient(New IPEndPoint(IPAddress.Any, 0))
        End If
        ' Allows the control address to be a broadcast address.
        Client.EnableBroadcast = True
        If TTL > 0 Then Client.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive, TTL)
        Return Client
    End Function

    ''' <summary>
    ''' A group is paged by its ID on the control address; a channel at its device's address,
    ''' named by the page's group or, with channel codes, by its own dial code.
    ''' </summary>
    Private Function GetTarget(ByVal Item As VoipAudioItem, ByRef GroupID As String, ByRef Channel As Integer) As IPEndPoint
        Dim DevAddr As IPAddress = Nothing
        If Item.AudioType = CommEnums.AudioPageTypes.Channel Then
            ' For example, with UseChannelCode a channel whose DialCode is "105" is named "105";
            ' otherwise the page's own GroupID is used.
            GroupID = If(m_PageInfo.UseChannelCode, Item.DialCode, m_Settings.GroupID)
            Channel = Item.Channel
            ' A channel without a valid IP gets no target, so SendStart and SendStop report a
            ' failure for it.
            If Not IPAddress.TryParse(Trim(Item.IPAddr), DevAddr) Then Return Nothing
            Return New IPEndPoint(DevAddr, ControlPort)
        Else
            GroupID = Item.DialCode
            Channel = 0
            ' Every group shares the one control endpoint and is told apart only by its group ID.
            Return m_ControlEP
        End If
    End Function

    Private Function SendStart(ByVal Item As VoipAudioItem) As Boolean
        Dim GroupID As String = "", Channel As Integer
        Dim Target As IPEndPoint = GetTarget(Item, GroupID, Channel)
        Dim Result As Boolean
        If Target Is Nothing Then Return False
        ' Only the start message carries the alternate audio address and port, and only when
        ' AltAudioAddr is set.
        Result = SendControl(VoipPacket.MSG_AUDIO_PAGE_START, Item.EncryptKey, Channel, Target,
                             VoipPacket.BuildAudioPageValues(True, GroupID, m_Settings.NumGroups, m_CodecTag, m_SSRC, m_PageInfo,
                                                             If(AltAudioAddr, AudioAddr, ""), AudioPort))
        If m_TextPage Then
            ' And, not AndAlso, so the text start is still sent when the audio start failed.
            Result = Result And SendControl(VoipPacket.MSG_TEXT_PAGE_START, Item.EncryptKey, Channel, Target,
                                            VoipPacket.BuildTextPageValues(True, GroupID, m_PageInfo.Priority, m_Settings.NumGroups, m_Settings.TextSettings))
        End If
        Return Result
    End Function

    Private Function SendStop(ByVal Item As VoipAudioItem) As Boolean
        Dim GroupID As String = "", Channel As Integer
        Dim Target As IPEndPoint = GetTarget(Item, GroupID, Channel)
        Dim Result As Boolean
        If Target Is Nothing Then Return False
        Result = SendControl(VoipPacket.MSG_AUDIO_PAGE_STOP, Item.EncryptKey, Channel, Target,
                             VoipPacket.BuildAudioPageValues(False, GroupID, m_Settings.NumGroups, m_CodecTag, m_SSRC, m_PageInfo, "", 0))
        If m_TextPage Then
            Result = Result And SendControl(VoipPacket.MSG_TEXT_PAGE_STOP, Item.EncryptKey, Channel, Target,
                                            VoipPacket.BuildTextPageValues(False, GroupID, m_PageInfo.Priority, m_Settings.NumGroups, m_Settings.TextSettings))
        End If
        Return Result
    End Function

    Private Function SendControl(ByVal MsgID As String, ByVal EncryptKey As String, ByVal Channel As Integer,
                                 ByVal Target As IPEndPoint, ByVal Values As List(Of String)) As Boolean
        Dim Packet() As Byte
        Try
            Packet = VoipPacket.Build(MsgID, VoipPacket.DEF_CALL_ID, Channel, Values)
            ' Each target uses its own key; a blank key sends the packet in the clear.
            If Not String.IsNullOrWhiteSpace(EncryptKey) Then
                SyncLock m_Crypto
                    Packet = m_Crypto.EncryptCtrl(EncryptKey, Packet)
                End SyncLock
            End If
            ' An encryptor that returns Nothing, or a socket already closed, counts as a failed
            ' send.
            If (Packet Is Nothing) OrElse (m_Client Is Nothing) Then Return False
            m_Client.Send(Packet, Packet.Length, Target)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region

#Region "Private Methods - audio"
    ''' <summary>
    ''' Sends the audio in 20 ms RTP packets, paced by the clock, reporting the position every
    ''' second and following seeks; a continuous page starts over at the end until stopped.
    ''' </summary>
    Private Function StreamAudio(ByVal Audio() As Byte, ByVal PayloadType As Byte, ByVal Dest As IPEndPoint, ByVal Continuous As Boolean) As Boolean
        ' For example, 1000 bytes of u-law give Ceiling(1000/160) = 7 packets, and Ceiling(7/50) =
        ' 1 second in total.
        Dim NumPackets As Integer = CInt(Math.Ceiling(Audio.Length / PACKET_BYTES))
        Dim TotalSecs As Integer = CInt(Math.Ceiling(NumPackets / PACKETS_PER_SEC))
        Dim Packet(RTP_HEADER_SIZE + PACKET_BYTES - 1) As Byte
        Dim Seq As UShort = CUShort(NewSSRC() And &HFFFFUI)
        Dim TimeStamp As UInt32 = NewSSRC()
        ' Packet Index is due (Index - BaseIndex) × 20 ms after the clock last restarted. A seek
        ' or a loop restarts the clock, so timing continues from there and the packets are not
        ' sent in a burst.
        Dim Clock As Stopwatch = Stopwatch.StartNew
        Dim BaseIndex As Integer = 0
        Dim Index As Integer = 0
        Dim LastSec As Integer = -1
        Dim Count As Integer
        Dim DueMS As Long
        Dim Result As Boolean = True

        RaiseEvent PageProgress(Me, New PageProgressArgs(0, TotalSecs))
        Do While Not m_StopRequest
            If m_SeekSecs >= 0 Then
                ' A seek to 3 seconds moves to packet 150, capped at NumPackets.
                Index = Math.Min(m_SeekSecs * PACKETS_PER_SEC, NumPackets)
                m_SeekSecs = -1
                BaseIndex = Index
                Clock.Restart()
            End If
            ' At the end, a continuous page starts over at packet 0 and the progress seconds are
            ' reported again from 0.
            If Index >= NumPackets Then
                If Not Continuous Then Exit Do
                Index = 0
                BaseIndex = 0
                LastSec = -1
                Clock.Restart()
            End If

            DueMS = CLng(Index - BaseIndex) * PACKET_MS
            ' Early packets wait in slices. With Index 10 and BaseIndex 0, the packet is due at
            ' 200 ms; at 170 ms the loop sleeps 30 ms and checks again, so stops and seeks are
            ' still seen.
            If Clock.ElapsedMilliseconds < DueMS Then
                Thread.Sleep(CInt(Math.Min(DueMS - Clock.ElapsedMilliseconds, WAIT_SLICE_MS)))
                Continue Do
            End If

            ' The last packet may be shorter: with 1000 bytes, packet 6 holds 1000 - 960 = 40
            ' bytes.
            Count = Math.Min(PACKET_BYTES, Audio.Length - Index * PACKET_BYTES)
            ReDim Packet(RTP_HEADER_SIZE + Count - 1)
            ' RTP version 2, with no padding, no extension and no CSRC entries.
            Packet(0) = &H80
            ' The marker bit is set on packet 0, which is also sent after each loop restart or a
            ' seek to 0.
            Packet(1) = If(Index = 0, CByte(PayloadType Or &H80), PayloadType)
            ' The sequence number, timestamp and SSRC are written big-endian.
            Packet(2) = CByte(Seq >> 8) : Packet(3) = CByte(Seq And &HFF)
            Packet(4) = CByte(TimeStamp >> 24) : Packet(5) = CByte((TimeStamp >> 16) And &HFF)
            Packet(6) = CByte((TimeStamp >> 8) And &HFF) : Packet(7) = CByte(TimeStamp And &HFF)
            Packet(8) = CByte(m_SSRC >> 24) : Packet(9) = CByte((m_SSRC >> 16) And &HFF)
            Packet(10) = CByte((m_SSRC >> 8) And &HFF) : Packet(11) = CByte(m_SSRC And &HFF)
            Array.Copy(Audio, Index * PACKET_BYTES, Packet, RTP_HEADER_SIZE, Count)
            Try
                m_Client.Send(Packet, Packet.Length, Dest)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Result = False
                Exit Do
            End Try
            ' The sequence number wraps from 65535 to 0.
            Seq = CUShort((CInt(Seq) + 1) And &HFFFF)
            ' The timestamp moves on by 160 per packet, one per sample of the 8 kHz RTP clock
            ' (which G.722 also uses), and wraps at 2^32.
            TimeStamp = CUInt((CLng(TimeStamp) + PACKET_BYTES) And &HFFFFFFFFL)

            ' Progress is reported once per second of audio: packet 50 reports 1 second.
            If Index \ PACKETS_PER_SEC <> LastSec Then
                LastSec = Index \ PACKETS_PER_SEC
                RaiseEvent PageProgress(Me, New PageProgressArgs(LastSec, TotalSecs))
            End If
            Index += 1
        Loop
        ' The final 100 percent report is only made when the page was not stopped.
        If Not m_StopRequest Then RaiseEvent PageProgress(Me, New PageProgressArgs(TotalSecs, TotalSecs))

        Return Result
    End Function

    ''' <summary>
    ''' A page without audio lasts for the text page time, or until stopped.
    ''' </summary>
    Private Sub WaitForPageEnd(ByVal Settings As VoipPageSettings)
        Dim Clock As Stopwatch = Stopwatch.StartNew
        Dim LimitMS As Double = -1
        ' PageTime is in seconds, so 10 gives 10000 ms. With no text page, or a PageTime of 0, the
        ' wait lasts until a stop.
        If (Settings.TextSettings IsNot Nothing) AndAlso (Settings.TextSettings.PageTime > 0) Then LimitMS = Settings.TextSettings.PageTime * 1000
        Do While Not m_StopRequest
            If (LimitMS >= 0) AndAlso (Clock.ElapsedMilliseconds >= LimitMS) Then Exit Do
            Thread.Sleep(WAIT_SLICE_MS)
        Loop
    End Sub

    Private Sub WaitOrStop(ByVal WaitMS As Integer)
        Dim Clock As Stopwatch = Stopwatch.StartNew
        ' Returns early on a stop, so the repeat countdown stops within one wait slice.
        Do While (Not m_StopRequest) AndAlso (Clock.ElapsedMilliseconds < WaitMS)
            Thread.Sleep(WAIT_SLICE_MS)
        Loop
    End Sub

    ''' <summary>
    ''' Loads the file as 8 kHz u-law (or G.722 for .g722 files).
    ''' </summary>
    Private Function LoadAudioFile(ByVal FileName As String, ByVal DoProcess As Boolean, ByRef Audio() As Byte, ByRef IsG722 As Boolean) As FileCodes
        Dim FileBytes() As Byte
        Dim Code As FileCodes
        ' Lowercased, so ".WAV" is handled like ".wav".
        Dim Ext As String = LCase(Path.GetExtension(FileName))

        Audio = Nothing
        IsG722 = False
        Try
            FileBytes = File.ReadAllBytes(FileName)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return FileCodes.FileError
        End Try

        Select Case Ext
            Case ".g722"
                IsG722 = True
                Audio = FileBytes
                Code = FileCodes.FileLoaded
            Case ".raw"
                Audio = FileBytes
                Code = FileCodes.FileLoaded
            Case ".wav"
                Code = DecodeWave(FileBytes, Audio)
            Case Else
                Code = FileCodes.BadFormat
        End Select

        ' The converter is used for unknown types and unsupported WAVE content, and also
        ' re-processes a loaded file when DoProcess is set. G.722 is never converted. Without the
        ' converter, DoProcess is ignored and BadFormat stays.
        If (Not IsG722) AndAlso ((Code = FileCodes.BadFormat) OrElse (DoProcess AndAlso Code = FileCodes.FileLoaded)) AndAlso AudioConverterInstalled() Then
            Code = ConvertWithTool(FileName, DoProcess, Audio)
        End If

        ' A load that gives no bytes, such as an empty .raw file, is reported as BadSize.
        If (Code = FileCodes.FileLoaded) AndAlso ((Audio Is Nothing) OrElse (Audio.Length = 0)) Then Code = FileCodes.BadSize
        Return Code
    End Function

    ''' <summary>
    ''' Reads a RIFF WAVE file of 8 or 16-bit PCM or u-law, mixes it to mono, brings it to 8 kHz
    ''' and codes it as u-law.
    ''' </summary>
    Private Shared Function DecodeWave(ByVal FileBytes() As Byte, ByRef Audio() As Byte) As FileCodes
        ' The chunks begin after the 12-byte RIFF header: "RIFF", the size, then "WAVE".
        Dim Pos As Integer = 12
        Dim ChunkID As String
        Dim ChunkSize As Integer
        Dim Format As Integer = -1, NumChannels As Integer, Rate As Integer, Bits As Integer
        Dim DataStart As Integer = -1, DataSize As Integer
        Dim Samples() As Integer
        Dim NumFrames As Integer, FrameBytes As Integer
        Dim Sum As Integer

        Try
            If (FileBytes.Length < 12) OrElse (Text.Encoding.ASCII.GetString(FileBytes, 0, 4) <> "RIFF") OrElse
               (Text.Encoding.ASCII.GetString(FileBytes, 8, 4) <> "WAVE") Then Return FileCodes.BadFormat

            Do While Pos + 8 <= FileBytes.Length
                ChunkID = Text.Encoding.ASCII.GetString(FileBytes, Pos, 4)
                ' The chunk size is read little-endian, as RIFF stores it.
                ChunkSize = BitConverter.ToInt32(FileBytes, Pos + 4)
                If ChunkSize < 0 Then Return FileCodes.FileError
                If ChunkID = "fmt " AndAlso ChunkSize >= 16 Then
                    Format = BitConverter.ToUInt16(FileBytes, Pos + 8)
                    NumChannels = BitConverter.ToUInt16(FileBytes, Pos + 10)
                    Rate = BitConverter.ToInt32(FileBytes, Pos + 12)
                    Bits = BitConverter.ToUInt16(FileBytes, Pos + 22)
                    ' For the extensible format &HFFFE, the real format code is the first two
                    ' bytes of the sub-format at offset 24 of the fmt data, which is Pos + 32.
                    If (Format = &HFFFE) AndAlso (ChunkSize >= 26) Then Format = BitConverter.ToUInt16(FileBytes, Pos + 32)
                ElseIf ChunkID = "data" Then
                    DataStart = Pos + 8
                    ' Clipped to the bytes actually present, so a truncated file still plays what
                    ' it holds.
                    DataSize = Math.Min(ChunkSize, FileBytes.Length - DataStart)
                    Exit Do
                End If
                ' Chunks are padded to an even size: a chunk of 17 bytes moves Pos by 8 + 17 + 1 =
                ' 26.
                Pos += 8 + ChunkSize + (ChunkSize And 1)
            Loop

            ' Either the fmt chunk or the data chunk is missing before the end of the file.
            If (Format < 0) OrElse (DataStart < 0) Then Return FileCodes.FileError
            If (NumChannels < 1) OrElse (Rate < 1) Then Return FileCodes.BadFormat
            If Not ((Format = CInt(CommEnums.AudioFormats.PCM) AndAlso (Bits = 8 OrElse Bits = 16)) OrElse
                    (Format = CInt(CommEnums.AudioFormats.uLaw) AndAlso Bits = 8)) Then Return FileCodes.BadFormat

            ' Data that is already 8 kHz mono u-law is copied without decoding.
            If (Format = CInt(CommEnums.AudioFormats.uLaw)) AndAlso (NumChannels = 1) AndAlso (Rate = SAMPLE_RATE) Then
                ReDim Audio(DataSize - 1)
                Array.Copy(FileBytes, DataStart, Audio, 0, DataSize)
                Return FileCodes.FileLoaded
            End If

            ' For example, 16-bit stereo gives 4 bytes per frame.
            FrameBytes = NumChannels * (Bits \ 8)
            NumFrames = DataSize \ FrameBytes
            ' Max(..., -1) makes an empty array when the data holds no whole frame.
            ReDim Samples(Math.Max(NumFrames - 1, -1))
            For Frame As Integer = 0 To NumFrames - 1
                Sum = 0
                For Chan As Integer = 0 To NumChannels - 1
                    Pos = DataStart + Frame * FrameBytes + Chan * (Bits \ 8)
                    If Format = CInt(CommEnums.AudioFormats.uLaw) Then
                        Sum += ULawToLinear(FileBytes(Pos))
                    ElseIf Bits = 8 Then
                        ' 8-bit PCM is unsigned around 128 and is moved to the 16-bit range: 255
                        ' becomes 127 << 8 = 32512.
                        Sum += (CInt(FileBytes(Pos)) - 128) << 8
                    Else
                        Sum += BitConverter.ToInt16(FileBytes, Pos)
                    End If
                Next
                ' The channels are averaged into one mono sample.
                Samples(Frame) = Sum \ NumChannels
            Next

            Audio = EncodeULaw(Resample(Samples, Rate))
            Return FileCodes.FileLoaded
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return FileCodes.FileError
        End Try
    End Function

    ''' <summary>
    ''' Linear interpolation to 8 kHz.
    ''' </summary>
    Private Shared Function Resample(ByVal Samples() As Integer, ByVal Rate As Integer) As Integer()
        Dim OutCount As Integer
        Dim Result() As Integer
        Dim SrcPos As Double, SrcIndex As Integer, Frac As Double

        If (Rate = SAMPLE_RATE) OrElse (Samples.Length = 0) Then Return Samples
        ' For example, 44100 samples at 44100 Hz give 8000 output samples.
        OutCount = CInt(Math.Floor(CLng(Samples.Length) * SAMPLE_RATE / Rate))
        ReDim Result(Math.Max(OutCount - 1, -1))
        For ndx As Integer = 0 To OutCount - 1
            ' Output sample 1 at 44100 Hz maps to source position 5.5125, so it is mixed from
            ' samples 5 and 6 with weights 0.4875 and 0.5125.
            SrcPos = ndx * CDbl(Rate) / SAMPLE_RATE
            SrcIndex = CInt(Math.Floor(SrcPos))
            Frac = SrcPos - SrcIndex
            If SrcIndex + 1 < Samples.Length Then
                Result(ndx) = CInt(Samples(SrcIndex) * (1 - Frac) + Samples(SrcIndex + 1) * Frac)
            Else
                ' Past the last pair of samples, the last source sample is held.
                Result(ndx) = Samples(Math.Min(SrcIndex, Samples.Length - 1))
            End If
        Next
        Return Result
    End Function

    Private Shared Function EncodeULaw(ByVal Samples() As Integer) As Byte()
        Dim Result(Samples.Length - 1) As Byte
        For ndx As Integer = 0 To Samples.Length - 1
            Result(ndx) = LinearToULaw(Samples(ndx))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' G.711 u-law coding of a 16-bit sample.
    ''' </summary>
    Private Shared Function LinearToULaw(ByVal Sample As Integer) As Byte
        Dim Sign As Integer = 0
        Dim Exponent As Integer = 7
        Dim Mask As Integer = &H4000
        Dim Mantissa As Integer

        If Sample < 0 Then
            Sample = -Sample
            Sign = &H80
        End If
        ' Clipped so that adding the bias of &H84 (132) stays within 15 bits: 32635 + 132 = 32767.
        If Sample > 32635 Then Sample = 32635
        Sample += &H84
        ' Finds the highest set bit from bit 14 down, which gives the segment. A sample of 0
        ' becomes 132 and ends with exponent 0.
        Do While (Exponent > 0) AndAlso ((Sample And Mask) = 0)
            Exponent -= 1
            Mask >>= 1
        Loop
        Mantissa = (Sample >> (Exponent + 3)) And &HF
        ' The bits are inverted as G.711 u-law stores them. For a sample of 0 the mantissa is (132
        ' >> 3) And &HF = 0, so the byte is &HFF.
        Return CByte((Not (Sign Or (Exponent << 4) Or Mantissa)) And &HFF)
    End Function

    Private Shared Function ULawToLinear(ByVal Value As Byte) As Integer
        Dim U As Integer = (Not CInt(Value)) And &HFF
        ' The inverse of LinearToULaw: &HFF gives U = 0, and (0 + &H84) << 0 - &H84 = 0.
        Dim Sample As Integer = ((((U And &HF) << 3) + &H84) << ((U >> 4) And 7)) - &H84
        Return If((U And &H80) <> 0, -Sample, Sample)
    End Function

    ''' <summary>
    ''' The converter beside the program, else the first one on the PATH; "" when there is none.
    ''' </summary>
    Private Shared Function FindConverter() As String
        ' Both names are tried, with and without ".exe".
        Dim Names() As String = {CONVERTER_NAME & ".exe", CONVERTER_NAME}
        Dim Dirs As New List(Of String)
        Try
            ' The program's own folder is searched before the PATH entries.
            Dirs.Add(AppDomain.CurrentDomain.BaseDirectory)
            Dirs.AddRange(If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator))
            For Each DirName As String In Dirs
                If String.IsNullOrWhiteSpace(DirName) Then Continue For
                For Each FileName As String In Names
                    If File.Exists(Path.Combine(DirName, FileName)) Then Return Path.Combine(DirName, FileName)
                Next
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Has the converter make 8 kHz mono u-law of any audio file, evening out the loudness when
    ''' DoProcess is set.
    ''' </summary>
    Private Shared Function ConvertWithTool(ByVal FileName As String, ByVal DoProcess As Boolean, ByRef Audio() As Byte) As FileCodes
        ' A unique temporary file, so that concurrent conversions do not overwrite each other.
        Dim TempFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".ulaw")
        Dim Args As String
        Try
            ' -y overwrites the output, -ac 1 and -ar 8000 make 8 kHz mono, and -f mulaw writes
            ' headerless u-law. The dynaudnorm filter is added only when DoProcess is set.
            Args = String.Format("-y -v quiet -i ""{0}"" -ac 1 -ar {1} {2}-f mulaw ""{3}""", FileName, SAMPLE_RATE,
                                 If(DoProcess, "-af dynaudnorm ", ""), TempFile)
            Using Proc As New Process
                Proc.StartInfo = New ProcessStartInfo(FindConverter(), Args) With {.UseShellExecute = False, .CreateNoWindow = True}
                Proc.Start()
                ' A converter that runs longer than CONVERT_TIMEOUT_MS is killed, and the result
                ' is a ConvertError.
                If (Not Proc.WaitForExit(CONVERT_TIMEOUT_MS)) Then
                    Proc.Kill()
                    Return FileCodes.ConvertError
                End If
                If (Proc.ExitCode <> 0) OrElse Not File.Exists(TempFile) Then Return FileCodes.ConvertError
            End Using
            Audio = File.ReadAllBytes(TempFile)
            Return FileCodes.FileLoaded
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return FileCodes.ConvertError
        Finally
            Try
                ' The temporary file is removed in every case; a failed delete is ignored.
                If File.Exists(TempFile) Then File.Delete(TempFile)
            Catch ex As Exception
            End Try
        End Try
    End Function
#End Region

End Class
End Namespace
