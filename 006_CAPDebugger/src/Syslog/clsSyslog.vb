' Listens for syslog datagrams on UDP port 514 and turns each accepted one into a clsSyslogMsg
' raised through SyslogPresent. InitCommunications binds the socket and starts two threads.
' ReceivePackets blocks on the socket and, while buffering is on, queues a timestamped copy of
' each datagram and sets a data signal. ProcessReceiveQueue wakes on that signal, drains the queue
' and passes each entry to ParseSyslogMsg, which validates the fields, applies the optional
' facility and tag filters and raises the event. The queue is guarded by m_ReceiveLock, and
' m_Stopped with the stop signal ends both threads; CloseCommunications tears this down and
' InitCommunications may run again.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports CAPDebugger.Syslog

Namespace Syslog
''' <summary>
''' Owns the socket, both worker threads and the wait handles; Dispose runs CloseCommunications, so
''' disposing also stops listening.
''' </summary>
Friend Class clsSyslog
    Implements IDisposable

    ''' <summary>
    ''' Raised on the processing thread, not the caller's thread, once per message that passes
    ''' parsing and filtering, and only while communications are not stopped, so handlers run
    ''' alongside the receive thread.
    ''' </summary>
    Public Event SyslogPresent(ByVal sender As Object, ByVal e As SyslogEventArgs)


    '  Component dispose and Garbage Collector methods
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Try
            ' m_Disposed is set before closing so the error handlers in CloseCommunications stop
            ' logging during teardown, and a second Dispose does nothing.
            If Not Me.m_Disposed Then
                Me.m_Disposed = True
                If disposing Then
                    Me.CloseCommunications()
                End If

            End If
        Catch ex As Exception
            ' Do Nothing

        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        Catch ex As Exception
            ' Do Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Both wait handles are created once here and reused across every Init/Close cycle;
    ''' CloseCommunications calls m_StopSignal.Set, so they must exist before it first runs.
    ''' </summary>
    Public Sub New()

        Try
            Me.m_Disposed = False
            Me.m_Stopped = False
            Me.m_CommInit = False
            Me.m_UseFilters = False
            Me.m_BufferPackets = False

            Me.m_DataSignal = New Threading.AutoResetEvent(False)
            Me.m_StopSignal = New Threading.ManualResetEvent(False)

            Me.m_Client = Nothing
            Me.m_ReceiveThread = Nothing
            Me.m_ProcessThread = Nothing
            Me.m_ReceiveQueue = Nothing
            Me.m_TagFilter = Nothing
            Me.m_FacilityFilter = Nothing

        Catch ex As Exception
            ErrorLog.WriteException(ex)

        End Try

    End Sub


    Private Const MSG_SPLITTER As String = "|"
    Private Const SYSLOG_PORT As Integer = 514
    Private Const STOP_TIMEOUT As Integer = 1000        'milliseconds
    ''' <summary>
    ''' Winsock IOCTL code applied to the socket in InitCommunications so that an ICMP
    ''' port-unreachable reply is not reported as a SocketException on the next Receive.
    ''' </summary>
    Private Const SIO_UDP_CONNRESET As Int32 = -1744830452
    '
    Private m_Stopped As Boolean                'communications stopped by user
    Private m_Disposed As Boolean                      'object disposing
    Private m_CommInit As Boolean               'TRUE = communications active
    ''' <summary>
    ''' True when at least one non-empty filter set was passed to InitCommunications; ParseSyslogMsg
    ''' reads it once per message.
    ''' </summary>
    Private m_UseFilters As Boolean
    ''' <summary>
    ''' Gates both queuing in ReceivePackets and parsing in ProcessReceiveQueue; while False,
    ''' datagrams are still read from the socket but discarded.
    ''' </summary>
    Private m_BufferPackets As Boolean
    '
    Private m_Client As UdpClient
    Private m_ReceiveThread As Threading.Thread
    Private m_ProcessThread As Threading.Thread
    ''' <summary>
    ''' Auto-reset, so several Set calls between waits collapse into one wake-up; the processing
    ''' loop therefore drains the whole queue each time it wakes.
    ''' </summary>
    Private m_DataSignal As Threading.AutoResetEvent
    ''' <summary>
    ''' Manual-reset, so it stays signalled for the processing thread after CloseCommunications;
    ''' InitCommunications resets it before starting new threads.
    ''' </summary>
    Private m_StopSignal As Threading.ManualResetEvent
    ''' <summary>
    ''' Guards m_ReceiveQueue between the receive thread, the processing thread, ClearMessageQueue
    ''' and CloseCommunications.
    ''' </summary>
    Private ReadOnly m_ReceiveLock As Object = New Object
    Private m_ReceiveQueue As Queue(Of clsMsgReceived)
    '
    Private m_TagFilter As HashSet(Of String)
    ''' <summary>
    ''' Private copies of the filter sets passed to InitCommunications; Nothing or an empty set
    ''' means that filter accepts everything.
    ''' </summary>
    Private m_FacilityFilter As HashSet(Of FACILITY_TYPES)
    '
    Private Class clsMsgReceived
        '
        Public Sub New()
            Me.MsgPacket = Nothing
            Me.MsgSource = Nothing
            Me.MsgDateTime = Date.MinValue
        End Sub

        Public Property MsgPacket As Byte()
        Public Property MsgSource As IPEndPoint
        ''' <summary>
        ''' Local receive time; ParseSyslogMsg takes the year from it because the syslog timestamp
        ''' carries none.
        ''' </summary>
        Public Property MsgDateTime As DateTime

    End Class


    ''' <summary>
    ''' Can be toggled while running; turning it off makes entries already queued be dequeued
    ''' without being parsed.
    ''' </summary>
    Public Property BufferPackets As Boolean
        Get
            Return Me.m_BufferPackets
        End Get
        Set(value As Boolean)
            Me.m_BufferPackets = value
        End Set
    End Property

    Public ReadOnly Property CommunicationsOpen As Boolean
        Get
            Return Me.m_CommInit
        End Get
    End Property


    Public Property UseFilters As Boolean
        Get
            Return Me.m_UseFilters
        End Get
        Set(value As Boolean)
            Me.m_UseFilters = value
        End Set
    End Property


    ''' <summary>
    ''' Drops datagrams not yet parsed; does nothing when communications are closed, since the queue
    ''' is then Nothing.
    ''' </summary>
    Public Sub ClearMessageQueue()
        '
        Try
            SyncLock Me.m_ReceiveLock
                If Me.m_ReceiveQueue IsNot Nothing Then Me.m_ReceiveQueue.Clear()
            End SyncLock

        Catch ex As Exception
            ErrorLog.WriteException(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Stops both threads and releases everything InitCommunications created. Each stage has its
    ''' own Try so a failure in one does not skip the rest, and it may run repeatedly or before any
    ''' InitCommunications.
    ''' </summary>
    Public Sub CloseCommunications()
        '
        Try
            Me.m_BufferPackets = False
            '
            'set the StopSignals
            Me.m_Stopped = True
            ' Wakes the processing thread from WaitAny; closing the client next makes the blocked
            ' Receive in ReceivePackets throw, and with m_Stopped already True that thread leaves
            ' its loop.
            Me.m_StopSignal.Set()
            '
            'close device
            If Me.m_Client IsNot Nothing Then Me.m_Client.Close()

        Catch ex As Exception
            If Not m_Disposed Then ErrorLog.WriteException(ex)

        End Try
        '
        Try
            'kill the processing thread
            If Me.m_ProcessThread IsNot Nothing Then
                If Me.m_ProcessThread.IsAlive Then
                    ' Each thread gets STOP_TIMEOUT (1000 ms) to exit on its own before it is
                    ' aborted.
                    If Not Me.m_ProcessThread.Join(STOP_TIMEOUT) Then Me.m_ProcessThread.Abort()
                End If
                '
                Me.m_ProcessThread = Nothing
            End If

        Catch ex As Exception
            If Not m_Disposed Then ErrorLog.WriteException(ex)

        End Try
        '
        Try
            'kill the receive thread
            If Me.m_ReceiveThread IsNot Nothing Then
                If Me.m_ReceiveThread.IsAlive Then
                    If Not Me.m_ReceiveThread.Join(STOP_TIMEOUT) Then Me.m_ReceiveThread.Abort()
                End If
                '
                Me.m_ReceiveThread = Nothing
            End If

        Catch ex As Exception
            If Not m_Disposed Then ErrorLog.WriteException(ex)

        End Try
        '
        Try
            Me.m_Client = Nothing
            '
            SyncLock Me.m_ReceiveLock
                ' Cleared under the lock so the receive thread, which rechecks the queue inside
                ' the same lock, cannot enqueue into a queue being discarded.
                If Me.m_ReceiveQueue IsNot Nothing Then
                    Me.m_ReceiveQueue.Clear()
                    Me.m_ReceiveQueue = Nothing
                End If
            End SyncLock
            '
            If Me.m_TagFilter IsNot Nothing Then
                ' These are copies of the caller's sets made in InitCommunications, so
                ' clearing them here leaves the caller's sets intact.
                Me.m_TagFilter.Clear()
                Me.m_TagFilter = Nothing
            End If
            '
            If Me.m_FacilityFilter IsNot Nothing Then
                Me.m_FacilityFilter.Clear()
                Me.m_FacilityFilter = Nothing
            End If

        Catch ex As Exception
            If Not m_Disposed Then ErrorLog.WriteException(ex)

        End Try
        '
        Try
            Me.m_BufferPackets = False
            Me.m_UseFilters = False
            Me.m_CommInit = False

        Catch ex As Exception
            If Not m_Disposed Then ErrorLog.WriteException(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Restarts listening. Returns True once the socket is bound and both threads run; on any
    ''' failure it logs, returns False and the Finally block closes everything again. StartBuffering
    ''' takes effect only on success.
    ''' </summary>
    Public Function InitCommunications(ByVal StartBuffering As Boolean,
                                       ByVal TagFilter As HashSet(Of String),
                                       ByVal FacilityFilter As HashSet(Of FACILITY_TYPES)) As Boolean
        '
        Dim i1 As Byte() = New Byte(0 To 3) {}
        Dim i2 As Byte() = New Byte(0 To 3) {}
        Dim Success As Boolean
        '
        Try
            Success = False
            '
            'close previous communications
            Me.CloseCommunications()
            ' Filters are copied only after the close above, which would otherwise discard them.
            ' UseFilters becomes True if either set has entries, so an empty tag set with a
            ' one-entry facility set still enables filtering.
            Me.m_UseFilters = False
            ' The copies keep the caller's comparer, so a case-insensitive tag set stays
            ' case-insensitive.
            If TagFilter IsNot Nothing Then Me.m_TagFilter = New HashSet(Of String)(TagFilter, TagFilter.Comparer)
            If FacilityFilter IsNot Nothing Then Me.m_FacilityFilter = New HashSet(Of FACILITY_TYPES)(FacilityFilter, FacilityFilter.Comparer)
            If TagFilter IsNot Nothing AndAlso TagFilter.Count > 0 Then Me.m_UseFilters = True
            If FacilityFilter IsNot Nothing AndAlso FacilityFilter.Count > 0 Then Me.m_UseFilters = True
            '
            'initialize thread control
            Me.m_Stopped = False
            ' The stop signal is still set from the close above; without this reset the new
            ' processing thread would exit at once.
            Me.m_StopSignal.Reset()
            Me.m_DataSignal.Reset()
            '
            'start a new collection
            Me.m_ReceiveQueue = New Queue(Of clsMsgReceived)
            ' Binds port 514 on all local addresses; if the port is taken or binding is refused
            ' this throws SocketException, and the Finally block closes everything.
            Me.m_Client = New UdpClient(New IPEndPoint(System.Net.IPAddress.Any, SYSLOG_PORT))
            '
            Try
                ' A failure here is only logged, and listening continues without the setting.
                Me.m_Client.Client.IOControl(SIO_UDP_CONNRESET, i1, i2)

            Catch ex As Exception
                ErrorLog.WriteException(ex)

            End Try
            '
            Me.m_ReceiveThread = New Threading.Thread(AddressOf ReceivePackets)
            Me.m_ProcessThread = New Threading.Thread(AddressOf ProcessReceiveQueue)
            Me.m_ProcessThread.Start()
            ' Until the Finally block applies StartBuffering, received datagrams are discarded,
            ' because the earlier close left BufferPackets False.
            Me.m_ReceiveThread.Start()
            Me.m_CommInit = True
            Success = True
            Return Success
            '
        Catch SockEx As SocketException
            ErrorLog.WriteException(SockEx)
            Return Success

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return Success
            '
        Finally
            ' Runs after the Return in every path, so BufferPackets is set only once both threads
            ' are running.
            If Success = True Then
                Me.m_BufferPackets = StartBuffering
            Else
                Me.CloseCommunications()
            End If
            '
        End Try

    End Function


    ''' <summary>
    ''' Accepts every facility when no facility set was given or it is empty; otherwise only
    ''' facilities listed in it.
    ''' </summary>
    Private Function IsValidFacility(ByVal Facility As FACILITY_TYPES) As Boolean
        '
        Dim Success As Boolean
        '
        Try
            Success = False
            '
            If Me.m_FacilityFilter Is Nothing OrElse Me.m_FacilityFilter.Count = 0 Then
                Success = True
            ElseIf Me.m_FacilityFilter.Contains(Facility) Then
                Success = True
            End If
            '
            Return Success
            '
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return Success
            '
        End Try

    End Function


    ''' <summary>
    ''' Same rule as IsValidFacility, with the lookup done by TagIsInFilter; with a non-empty tag
    ''' set an empty tag is rejected.
    ''' </summary>
    Private Function IsValidTag(ByVal Tag As String) As Boolean
        '
        Dim Success As Boolean
        '
        Try
            Success = False
            '
            If Me.m_TagFilter Is Nothing OrElse Me.m_TagFilter.Count = 0 Then
                Success = True
            ElseIf Me.TagIsInFilter(Tag) Then
                Success = True
            End If
            '
            Return Success
            '
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return Success
            '
        End Try

    End Function


    ''' <summary>
    ''' Turns one queued datagram into a clsSyslogMsg in fixed stages: text, priority, timestamp,
    ''' hostname, tag, values. Each stage runs only while ParsedOK is still True. Returns False for
    ''' anything malformed or filtered out, and raises SyslogPresent on success.
    ''' </summary>
    Private Function ParseSyslogMsg(ByVal MsgReceived As clsMsgReceived) As Boolean
        '
        Dim ParsedOK As Boolean
        Dim RawMsg As String = ""
        Dim MsgTag As String = ""
        Dim MsgCapID As String = ""
        Dim MsgIP As String = ""
        Dim MsgHostname As String = ""
        Dim MsgTimeStamp As String = ""
        Dim MsgText As String = ""
        Dim rawMsgConvert As String = ""
        Dim valueText As String
        Dim dblMsgdate As Date = Date.MinValue
        Dim delim1 As Integer
        Dim delim2 As Integer
        Dim delim3 As Integer
        Dim iFac As Integer
        Dim iSev As Integer
        Dim MsgID As Integer
        Dim MsgValues As String()
        Dim SyslogMsg As clsSyslogMsg
        Dim MsgArray As Byte()
        Dim MsgLen As Integer
        Dim UsingFilters As Boolean
        '
        Try
            ParsedOK = True
            'capture for performance
            UsingFilters = Me.m_UseFilters
            '
            'I maybe should check for valid dates split across a year, but
            'AFAIK the current syslog format will delay past a year with a value like "Dec-31-2016-23:59:59.99"
            'or even a full 4-digit year in the time stamp, but the current version does not do this
            '
            '**************************************************
            'reconstruct the text message
            If ParsedOK Then
                If MsgReceived Is Nothing Then
                    ParsedOK = False
                Else
                    MsgArray = MsgReceived.MsgPacket
                    If MsgArray Is Nothing Then
                        ParsedOK = False
                    Else
                        MsgLen = MsgArray.GetLength(0)
                        If MsgLen = 0 Then
                            ParsedOK = False
                        End If
                    End If
                End If
            End If
            '
            'capture the IP address for future reference
            If ParsedOK Then If MsgReceived.MsgSource IsNot Nothing Then MsgIP = MsgReceived.MsgSource.Address.ToString
            '
            'convert bytes to strings and capture the syslog-formatted message in RawMsg
            If ParsedOK Then
                ' ASCII decoding, then the text is cut at the first NUL; a packet that begins with
                ' NUL yields empty text and is rejected.
                rawMsgConvert = System.Text.Encoding.ASCII.GetString(MsgArray, 0, MsgLen)
                delim1 = InStr(rawMsgConvert, vbNullChar)
                If delim1 = 1 Then
                    rawMsgConvert = ""
                ElseIf delim1 > 1 Then
                    rawMsgConvert = Mid(rawMsgConvert, 1, delim1 - 1)
                End If
                '
                If rawMsgConvert.Length = 0 Then
                    ParsedOK = False
                Else
                    RawMsg = rawMsgConvert
                End If
            End If
            '
            '**************************************************
            'extract number enclosed in <>
            If ParsedOK Then
                If Not RawMsg.StartsWith("<") Then
                    'not a syslog pattern
                    ParsedOK = False
                Else
                    'look for closing bracket
                    delim1 = InStr(RawMsg, ">")
                    ' The closing bracket must sit at position 3 to 5, so the priority has one to
                    ' three characters; "<34>" gives delim1 4 and valueText "34".
                    If delim1 < 3 Or delim1 > 5 Then
                        'not a syslog pattern
                        ParsedOK = False
                    Else
                        'extract the bracketed part
                        valueText = Mid(RawMsg, 2, delim1 - 2)
                        'remove the bracketed part from the original string
                        RawMsg = Mid(RawMsg, delim1 + 1)
                        '
                        If AllDigits(valueText) = False Then
                            'not a syslog pattern
                            ParsedOK = False
                        Else
                            delim2 = CInt(Val(valueText))
                            If delim2 > 255 Then
                                'not a syslog pattern
                                ParsedOK = False
                            Else
                                ' Low three bits give severity and the next five give facility: 34
                                ' gives severity 34 And 7 = 2 and facility (34 And 248) \ 8 = 4,
                                ' so facility ranges from 0 to 31.
                                iSev = delim2 And &H7
                                iFac = (delim2 And &HF8) \ 8
                                '
                                If UsingFilters Then
                                    If Not Me.IsValidFacility(CType(iFac, FACILITY_TYPES)) Then
                                        'ignore this record if using filters and facility is not one of them
                                        ParsedOK = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            '
            '**************************************************
            'extract syslog timestamp
            'format is Mmm dd hh:mm:ss
            If ParsedOK Then
                ' The timestamp is exactly the next 15 characters, "Mmm dd hh:mm:ss", with a
                ' single-digit day padded by a space; shorter text is rejected.
                MsgTimeStamp = Mid(RawMsg, 1, 15)
                'remove the time stamp part from the original string
                RawMsg = Mid(RawMsg, 16)
                '
                If MsgTimeStamp.Length <> 15 Then
                    ParsedOK = False
                Else
                    ' The year of the receive time is inserted after the day, turning "Mmm dd
                    ' hh:mm:ss" into "Mmm dd, yyyy hh:mm:ss" for invariant-culture parsing;
                    ' TimeStamp keeps the original 15 characters.
                    valueText = Mid(MsgTimeStamp, 1, 6) & ", " &
                                MsgReceived.MsgDateTime.Year.ToString &
                                Mid(MsgTimeStamp, 7)
                    '
                    If Not Date.TryParse(valueText, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dblMsgdate) Then
                        ParsedOK = False
                    End If
                End If
            End If
            '
            '**************************************************
            'eliminate leading spaces
            If ParsedOK Then
                ' A space must follow the timestamp; Trim then removes every leading space and any
                ' trailing ones.
                If Not RawMsg.StartsWith(" ") Then
                    ParsedOK = False
                Else
                    RawMsg = Trim(RawMsg)
                End If
            End If
            '
            '**************************************************
            'extract hostname

            If ParsedOK Then
                delim1 = InStr(RawMsg, " ")
                ' After the Trim the text cannot start with a space, so this rejects only text
                ' with no space at all, a hostname with nothing after it.
                If delim1 < 2 Then
                    ParsedOK = False
                Else
                    MsgHostname = Mid(RawMsg, 1, delim1 - 1)
                    '
                    RawMsg = Trim(Mid(RawMsg, delim1 + 1))
                End If
            End If
            '
            '**************************************************
            'extract tag field
            If ParsedOK Then
                ' The tag ends at the first colon or space, whichever comes first: "app[12]: text"
                ' gives tag "app[12]" and remaining text "text". With neither present, or with a
                ' leading colon, the tag stays empty.
                delim1 = InStr(RawMsg, ":")
                delim2 = InStr(RawMsg, " ")
                '
                If delim1 > 0 And delim2 > 0 Then
                    delim3 = Math.Min(delim1, delim2)
                ElseIf delim1 > 0 Then
                    delim3 = delim1
                ElseIf delim2 > 0 Then
                    delim3 = delim2
                Else
                    delim3 = 0
                End If
                '
                If delim3 > 0 Then
                    If delim3 > 1 Then MsgTag = Trim(Mid(RawMsg, 1, delim3 - 1))
                    'remove the tag from the original string
                    RawMsg = Trim(Mid(RawMsg, delim3 + 1))
                End If
                '
                If UsingFilters Then
                    If Not Me.IsValidTag(MsgTag) Then
                        'ignore this record if using filters and tag is not one of them
                        ParsedOK = False
                    End If
                End If
            End If
            '
            '**************************************************
            'extract values
            If ParsedOK Then
                ' A message with nothing left after the tag is rejected.
                If RawMsg.Length = 0 Then
                    ParsedOK = False
                Else
                    ' Text is split into fields only for tags found in the tag filter; without a
                    ' tag set every message keeps its whole text.
                    If Not Me.TagIsInFilter(MsgTag) Then
                        'msg_tag is not defined in capDebugger and must have been sent by some other application
                        MsgText = RawMsg
                    Else
                        ' Fields are CapID, message ID and text: "ABC|12|hello" gives "ABC", 12
                        ' and "hello". Val reads the leading number, so a non-numeric ID becomes
                        ' 0, while one too large for Integer throws and the message is dropped by
                        ' the outer Catch. Anything after a fourth field is not kept.
                        MsgValues = Split(RawMsg, MSG_SPLITTER)
                        '
                        If MsgValues.Length < 3 Then
                            'shouldn't be here, but have an unknown msg_tag for capDebugger
                            MsgText = RawMsg
                        Else
                            MsgCapID = MsgValues(0)
                            MsgID = CInt(Val(MsgValues(1)))
                            MsgText = MsgValues(2)
                        End If
                    End If
                End If
            End If
            '
            '**************************************************
            'successful parsing, raise the event with the record
            If ParsedOK Then
                ' The event is skipped if a close began during parsing, though the function still
                ' returns True.
                SyslogMsg = New clsSyslogMsg
                SyslogMsg.RecDateTime = MsgReceived.MsgDateTime
                ' RawMessage keeps the whole text before the first NUL, priority prefix included,
                ' not the trimmed remainder.
                SyslogMsg.RawMessage = rawMsgConvert
                SyslogMsg.Facility = iFac
                SyslogMsg.Severity = iSev
                SyslogMsg.TimeStamp = MsgTimeStamp
                SyslogMsg.TimeValue = dblMsgdate
                SyslogMsg.Hostname = MsgHostname
                SyslogMsg.SourceIP = MsgIP
                SyslogMsg.Tag = MsgTag
                SyslogMsg.CapID = MsgCapID
                SyslogMsg.MessageID = MsgID
                SyslogMsg.MessageText = MsgText
                '
                If Not Me.m_Stopped Then RaiseEvent SyslogPresent(Me, New SyslogEventArgs(SyslogMsg))
            End If
            '
            Return ParsedOK
            '
        Catch TAEx As Threading.ThreadAbortException
            'thread being aborted
            Return False

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
            '
        End Try

    End Function


    ''' <summary>
    ''' Consumer loop: waits on the stop signal (index 0) or the data signal (index 1), and on data
    ''' drains the queue, since one auto-reset signal may stand for several datagrams. Entries are
    ''' dequeued even while BufferPackets is False, so they are dropped unparsed.
    ''' </summary>
    Private Sub ProcessReceiveQueue()
        '
        Dim WIndex As Integer
        Dim WaitHandles(0 To 1) As System.Threading.WaitHandle
        Dim MsgReceived As clsMsgReceived
        '
        Try
            WaitHandles(0) = Me.m_StopSignal
            WaitHandles(1) = Me.m_DataSignal
            '
            While Not Me.m_Stopped
                WIndex = Threading.WaitHandle.WaitAny(WaitHandles)
                '
                If Not m_Stopped And WIndex = 1 Then
                    If Me.m_ReceiveQueue IsNot Nothing Then
                        If Me.m_ReceiveQueue.Count > 0 Then
                            'the data signal has occurred
                            'pull a packet from the buffer
                            While Not Me.m_Stopped And Me.m_ReceiveQueue.Count > 0
                                MsgReceived = Nothing
                                'remove value from stored data
                                SyncLock Me.m_ReceiveLock
                                    ' Count is checked again inside the lock because
                                    ' CloseCommunications or ClearMessageQueue may empty the queue
                                    ' after the outer check; MsgReceived then stays Nothing and
                                    ' ParseSyslogMsg rejects it.
                                    If Me.m_ReceiveQueue.Count > 0 Then MsgReceived = Me.m_ReceiveQueue.Dequeue
                                End SyncLock
                                '
                                'process the new data point if capturing results
                                If Not Me.m_Stopped And m_BufferPackets Then Me.ParseSyslogMsg(MsgReceived)
                            End While
                        End If
                    End If
                End If
            End While

        Catch thrEx As Threading.ThreadAbortException
            ''  thread aborting

        Catch ex As Exception
            'just exit thread

        End Try

    End Sub


    ''' <summary>
    ''' Producer loop: Receive blocks until a datagram arrives and fills SendingIPE with its sender.
    ''' Socket errors are swallowed so one failed receive does not end the loop; closing the client
    ''' during shutdown also lands there, and the loop then ends on m_Stopped.
    ''' </summary>
    Private Sub ReceivePackets()
        '
        Dim MsgRaw As Byte()
        Dim SendingIPE As IPEndPoint = New IPEndPoint(System.Net.IPAddress.Any, SYSLOG_PORT)
        Dim MsgReceived As clsMsgReceived = Nothing
        '
        Try
            '
            While Not Me.m_Stopped
                'version 3.0.0.4 did not handle exceptions here, which caused the stream to stop after an exception
                MsgRaw = Nothing
                Try
                    'this function call will wait until a message is received
                    MsgRaw = m_Client.Receive(SendingIPE)

                Catch SockEx As SocketException
                    'socket is aborted when closing the program
                    If Not Me.m_Stopped Then Threading.Thread.Sleep(1)

                End Try
                '
                'new data point
                If Me.m_Stopped = False And Me.m_BufferPackets = True And MsgRaw IsNot Nothing Then
                    ' The packet is copied and stamped with the local receive time before queuing.
                    MsgReceived = New clsMsgReceived
                    MsgReceived.MsgPacket = CType(MsgRaw.Clone, Byte())
                    MsgReceived.MsgSource = SendingIPE
                    MsgReceived.MsgDateTime = DateTime.Now
                    'load into buffer
                    SyncLock Me.m_ReceiveLock
                        If Me.m_ReceiveQueue IsNot Nothing Then
                            ' Stopped and buffering are rechecked under the lock so nothing is
                            ' queued once CloseCommunications has begun clearing the queue.
                            If Not Me.m_Stopped And m_BufferPackets Then
                                Me.m_ReceiveQueue.Enqueue(MsgReceived)
                                'allow other thread to process the data
                                Me.m_DataSignal.Set()
                            End If
                        End If
                    End SyncLock
                End If
                '
            End While

        Catch thrEx As Threading.ThreadAbortException
            'thread being aborted

        Catch ex As Exception
            ErrorLog.WriteException(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Looks up the upper-cased tag, so entries in the tag set must be upper case unless its
    ''' comparer ignores case; an empty or Nothing tag is never in the filter.
    ''' </summary>
    Private Function TagIsInFilter(ByVal Tag As String) As Boolean
        '
        Dim Success As Boolean
        '
        Try
            Success = False
            '
            If Tag IsNot Nothing AndAlso Tag.Length > 0 Then
                If Me.m_TagFilter IsNot Nothing Then Success = Me.m_TagFilter.Contains(Tag.ToUpper)
            End If
            '
            Return Success
            '
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return Success
            '
        End Try

    End Function

End Class
End Namespace
