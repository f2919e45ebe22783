Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Renci.SshNet
Imports Renci.SshNet.Common

''' <summary>
''' Runs commands on a device through a terminal: each command is framed by two echo markers so its
''' output and exit status can be read back, and prompts that appear while it runs (such as those
''' of passwd) are answered.
''' </summary>
Friend Class TerminalShell

    ''' <summary>
    ''' Matches the begin marker together with its line break, so the output taken after it starts
    ''' on the next line; the optional CR covers terminals that end lines with CRLF.
    ''' </summary>
    Private Shared ReadOnly BeginMark As New Regex("__VSBEGIN__\r?\n")
    ''' <summary>
    ''' Captures the exit status digits printed right after the end marker, e.g. __VSEND__127 gives
    ''' 127.
    ''' </summary>
    Private Shared ReadOnly EndMark As New Regex("__VSEND__(\d+)")

    ''' <summary>
    ''' Writer sends one line to the device and Reader returns whatever text has arrived, or an
    ''' empty string when nothing has; each session decides how they reach the device.
    ''' </summary>
    Private ReadOnly m_Write As Action(Of String)
    Private ReadOnly m_Read As Func(Of String)
    ''' <summary>
    ''' All text received during the session. It is never trimmed, and m_Pos marks how much of it
    ''' earlier waits have already taken.
    ''' </summary>
    Private ReadOnly m_Buffer As New StringBuilder
    Private m_Pos As Integer = 0

    Public Sub New(ByVal Writer As Action(Of String), ByVal Reader As Func(Of String))
        m_Write = Writer
        m_Read = Reader
    End Sub

    Public Sub Send(ByVal Line As String)
        m_Write(Line)
    End Sub

    ''' <summary>
    ''' Waits until one of Patterns matches the text not yet taken. The match is taken and its
    ''' index returned; -1 when Timeout (ms) passed or Token was canceled first.
    ''' </summary>
    Public Function WaitFor(ByVal Patterns As IList(Of Regex), ByVal Timeout As Integer, ByVal Token As CancellationToken, ByRef Found As Match) As Integer
        ' The limit is checked only after the buffered text has been searched, so a match that has
        ' already arrived is returned even with a zero timeout.
        Dim Limit As DateTime = DateTime.Now.AddMilliseconds(Timeout)
        Do
            Dim Text As String = m_Buffer.ToString
            Dim Best As Integer = -1
            ' Each pattern is matched from m_Pos. The match that starts earliest wins, and on
            ' equal starts the pattern listed first wins because the comparison is strict.
            For Index As Integer = 0 To Patterns.Count - 1
                Dim Hit As Match = Patterns(Index).Match(Text, m_Pos)
                If Hit.Success AndAlso (Best < 0 OrElse Hit.Index < Found.Index) Then
                    Best = Index
                    Found = Hit
                End If
            Next
            If Best >= 0 Then
                ' Everything up to the end of the match counts as taken, so text before the
                ' winning match is skipped for good and later waits never see it.
                m_Pos = Found.Index + Found.Length
                Return Best
            End If
            If Token.IsCancellationRequested OrElse DateTime.Now > Limit Then Return -1
            Dim NewText As String = m_Read()
            ' An empty read means nothing is waiting yet; the short sleep keeps the loop from
            ' spinning while the device is silent.
            If String.IsNullOrEmpty(NewText) Then
                Thread.Sleep(20)
            Else
                m_Buffer.Append(NewText)
            End If
        Loop
    End Function

    ''' <summary>
    ''' Runs CommandStr and returns its exit status, or -1 when the end marker did not come in
    ''' time. Each prompt of Answers that shows up while it runs gets its reply sent.
    ''' </summary>
    Public Function Run(ByVal CommandStr As String, ByVal Timeout As Integer, ByVal Token As CancellationToken, ByVal Answers As IList(Of KeyValuePair(Of Regex, String)), ByRef Output As String) As Integer

        Output = String.Empty
        ' Each quote pair in the literal sends two quotes, so the shell prints __VSBEGIN__ while
        ' the echoed command line holds __VS""BEGIN__, which cannot match the markers. The
        ' parentheses run the command in a subshell so $? is the status of the whole command.
        m_Write("echo __VS""""BEGIN__; (" & CommandStr & "); echo __VS""""END__$?")

        Dim Found As Match = Nothing
        ' Waiting for the begin marker first skips leftover text such as earlier prompts, so it
        ' never lands in Output.
        If WaitFor(New Regex() {BeginMark}, Timeout, Token, Found) < 0 Then Return -1
        Dim Start As Integer = m_Pos

        ' The end marker is at index 0, so the answer prompts start at index 1 and Answers(Index -
        ' 1) holds the reply for the prompt found.
        Dim Patterns As New List(Of Regex) From {EndMark}
        If Answers IsNot Nothing Then Patterns.AddRange(Answers.Select(Function(Item) Item.Key))
        Do
            Dim Index As Integer = WaitFor(Patterns, Timeout, Token, Found)
            If Index < 0 Then Return -1
            If Index = 0 Then Exit Do
            ' After a reply the loop waits again, so a prompt that shows up again is answered
            ' again, until the end marker or the timeout.
            m_Write(Answers(Index - 1).Value)
        Loop

        ' Example: a buffer of __VSBEGIN__\r\nok\r\n__VSEND__0 gives Output "ok" plus LF and a
        ' result of 0. CRs are removed so output reads the same from every terminal.
        Output = m_Buffer.ToString(Start, Found.Index - Start).Replace(vbCr, "")
        Return CInt(Found.Groups(1).Value)

    End Function

End Class

''' <summary>
''' One logged-in shell session with a device.
''' </summary>
Friend MustInherit Class ShellSession
    Implements IDisposable

    ''' <summary>
    ''' Connects and logs in: Okay, Failed for a refused password, TimeOut when the device did not
    ''' answer.
    ''' </summary>
    Public MustOverride Function Open(ByVal Settings As ShellSettings, ByVal Password As String) As ConnectResults

    ''' <summary>
    ''' Runs one command; returns its exit status, or -1 when it could not be run or timed out.
    ''' </summary>
    Public MustOverride Function Run(ByVal CommandStr As String, ByVal Timeout As Integer, ByVal Token As CancellationToken, ByVal Answers As IList(Of KeyValuePair(Of Regex, String)), ByRef Output As String) As Integer

    Public MustOverride ReadOnly Property IsOpen As Boolean
    Public MustOverride ReadOnly Property IsSecure As Boolean
    Public MustOverride Sub Close()

    ''' <summary>
    ''' Dispose only closes, so a Using block ends the session. Open closes any earlier connection
    ''' first, so the same object may be opened again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

End Class

''' <summary>
''' Shell session over SSH. Commands run on a command channel; with the full shell option, or when
''' a command needs its prompts answered, they run in an interactive shell with a terminal.
''' </summary>
Friend Class SshSession
    Inherits ShellSession

    Private m_Client As SshClient = Nothing
    Private m_Stream As ShellStream = Nothing
    ''' <summary>
    ''' Created on the first terminal command and then kept, so later terminal commands share one
    ''' shell and its buffer.
    ''' </summary>
    Private m_Terminal As TerminalShell = Nothing
    ''' <summary>
    ''' Both are recorded at Open: whether every command uses the terminal, and the buffer size of
    ''' the shell stream.
    ''' </summary>
    Private m_FullShell As Boolean
    Private m_BufferSize As Integer

    Public Overrides Function Open(ByVal Settings As ShellSettings, ByVal Password As String) As ConnectResults
        ' Drops any earlier connection so that its stream and terminal are not reused with the new
        ' client.
        Close()
        Try
            Dim Info As New ConnectionInfo(Settings.IPAddr, Settings.SSHPort, Settings.UserName, New PasswordAuthenticationMethod(Settings.UserName, Password))
            ' The timeout is at least 1000 ms, e.g. a SecureTimeout of 200 becomes 1000.
            Info.Timeout = TimeSpan.FromMilliseconds(Math.Max(Settings.SecureTimeout, 1000))
            m_Client = New SshClient(Info)
            If Settings.KeepAlive Then m_Client.KeepAliveInterval = TimeSpan.FromSeconds(15)
            m_Client.Connect()
            m_FullShell = Settings.Options.UseFullShell
            m_BufferSize = Math.Max(Settings.BufferSize, 1024)
            Return ConnectResults.Okay
        Catch ex As Exception
            Close()
            ' Only an authentication refusal counts as Failed, so the caller can go on to the next
            ' password; any other error counts as TimeOut.
            If TypeOf ex Is SshAuthenticationException Then Return ConnectResults.Failed
            Return ConnectResults.TimeOut
        End Try
    End Function

    Public Overrides Function Run(ByVal CommandStr As String, ByVal Timeout As Integer, ByVal Token As CancellationToken, ByVal Answers As IList(Of KeyValuePair(Of Regex, String)), ByRef Output As String) As Integer
        Output = String.Empty
        ' Prompts can only be answered in a terminal, so a command with Answers always uses it,
        ' even without the full shell option.
        If m_FullShell OrElse Answers IsNot Nothing Then
            If m_Terminal Is Nothing Then
                ' Terminal type vt100, 200 columns by 50 rows, 800 by 600 pixels, using the
                ' session's buffer size.
                m_Stream = m_Client.CreateShellStream("vt100", 200, 50, 800, 600, m_BufferSize)
                m_Terminal = New TerminalShell(Sub(Line As String)
                                                   ' Lines end in LF alone and are flushed at once, so
                                                   ' the device gets each line without waiting for more
                                                   ' data.
                                                   m_Stream.Write(Line & vbLf)
                                                   m_Stream.Flush()
                                               End Sub, Function() m_Stream.Read())
            End If
            Return m_Terminal.Run(CommandStr, Timeout, Token, Answers, Output)
        End If
        ' Without a terminal the command runs on its own channel, and its output and exit status
        ' come from the channel instead of from markers.
        Using Cmd As SshCommand = m_Client.CreateCommand(CommandStr)
            Cmd.CommandTimeout = TimeSpan.FromMilliseconds(Timeout)
            Dim Async As IAsyncResult = Cmd.BeginExecute()
            ' Polling every 50 ms lets a cancel stop the wait; a canceled command returns -1 with
            ' no output.
            Do Until Async.AsyncWaitHandle.WaitOne(50)
                If Token.IsCancellationRequested Then
                    Cmd.CancelAsync()
                    Return -1
                End If
            Loop
            Output = Cmd.EndExecute(Async)
            Return Cmd.ExitStatus
        End Using
    End Function

    Public Overrides ReadOnly Property IsOpen As Boolean
        Get
            Return m_Client IsNot Nothing AndAlso m_Client.IsConnected
        End Get
    End Property

    Public Overrides ReadOnly Property IsSecure As Boolean
        Get
            ' An SSH session is always the secure kind; TelnetSession answers False.
            Return True
        End Get
    End Property

    Public Overrides Sub Close()
        Try
            ' The stream is disposed before the client it runs on. Errors during teardown are
            ' ignored, because the connection may already be broken.
            If m_Stream IsNot Nothing Then m_Stream.Dispose()
            If m_Client IsNot Nothing Then
                If m_Client.IsConnected Then m_Client.Disconnect()
                m_Client.Dispose()
            End If
        Catch ex As Exception
        End Try
        ' The fields are cleared even when teardown failed, so IsOpen reports False and the next
        ' terminal command builds a new shell.
        m_Stream = Nothing
        m_Terminal = Nothing
        m_Client = Nothing
    End Sub

End Class

''' <summary>
''' Shell session over Telnet. Every option the device offers is refused, so the session is a
''' plain line terminal.
''' </summary>
Friend Class TelnetSession
    Inherits ShellSession

    ''' <summary>
    ''' Telnet command bytes. IAC starts a command, DO, DONT, WILL and WONT negotiate one option,
    ''' and SB and SE enclose a subnegotiation.
    ''' </summary>
    Private Const IAC As Byte = 255
    Private Const DONT As Byte = 254
    Private Const DO_ As Byte = 253
    Private Const WONT As Byte = 252
    Private Const WILL As Byte = 251
    Private Const SB As Byte = 250
    Private Const SE As Byte = 240

    ''' <summary>
    ''' Without the Multiline option $ means the end of the text received, so a prompt counts only
    ''' when nothing but whitespace has come after it.
    ''' </summary>
    Private Shared ReadOnly LoginPrompt As New Regex("(?i)login:\s*$")
    Private Shared ReadOnly PasswdPrompt As New Regex("(?i)password:\s*$")
    Private Shared ReadOnly ReadyMark As New Regex("__VSREADY__")
    ''' <summary>
    ''' A second login prompt after the password also counts as a refusal, as do messages containing
    ''' incorrect or denied.
    ''' </summary>
    Private Shared ReadOnly Refused As New Regex("(?i)incorrect|denied|login:\s*$")
    ''' <summary>
    ''' A text ending in one of the usual shell prompt characters; seeing it makes Open send the
    ''' ready marker again.
    ''' </summary>
    Private Shared ReadOnly ShellPrompt As New Regex("[#$>%]\s*$")

    Private m_Client As TcpClient = Nothing
    Private m_Stream As NetworkStream = Nothing
    Private m_Terminal As TerminalShell = Nothing
    ''' <summary>
    ''' Bytes read but not yet decoded. An option sequence cut off at the end of a read waits here
    ''' for the rest.
    ''' </summary>
    Private m_Pending As New List(Of Byte)
    Private m_Buffer As Byte()

    Public Overrides Function Open(ByVal Settings As ShellSettings, ByVal Password As String) As ConnectResults
        Close()
        Dim Found As Match = Nothing
        Try
            ' Connect timeout and cancel come from the settings; a failure throws and ends in
            ' TimeOut below.
            m_Client = TcpTest.ConnectTcp(Settings.IPAddr, Settings.TelnetPort, Settings.LocalIP, Settings.NormalTimeout, Settings.Token)
            m_Stream = m_Client.GetStream
            ReDim m_Buffer(Math.Max(Settings.BufferSize, 1024) - 1)
            ' The terminal reads through ReadText, so option requests are answered while Open
            ' waits for prompts.
            m_Terminal = New TerminalShell(AddressOf SendLine, AddressOf ReadText)

            ' No login prompt within NormalTimeout counts as no answer rather than a refused
            ' password.
            If m_Terminal.WaitFor(New Regex() {LoginPrompt}, Settings.NormalTimeout, Settings.Token, Found) < 0 Then
                Close()
                Return ConnectResults.TimeOut
            End If
            SendLine(Settings.UserName)
            If m_Terminal.WaitFor(New Regex() {PasswdPrompt}, Settings.NormalTimeout, Settings.Token, Found) < 0 Then
                Close()
                Return ConnectResults.TimeOut
            End If
            SendLine(Password)

            ' The login may drop what was typed ahead, so the ready marker is sent again at each
            ' prompt and after each quiet second until it comes back.
            Dim Limit As DateTime = DateTime.Now.AddMilliseconds(Settings.NormalTimeout)
            Do While DateTime.Now < Limit AndAlso Not Settings.Token.IsCancellationRequested
                ' Index 0 is the marker's output, 1 a refusal and 2 a prompt; the earliest match
                ' wins, and -1 after a quiet second also falls into Case Else.
                Select Case m_Terminal.WaitFor(New Regex() {ReadyMark, Refused, ShellPrompt}, 1000, Settings.Token, Found)
                    Case 0
                        Return ConnectResults.Okay
                    Case 1
                        Close()
                        Return ConnectResults.Failed
                    Case Else
                        ' The doubled quotes keep the echoed command line from matching ReadyMark;
                        ' only the shell's output of the echo matches it.
                        SendLine("echo __VS""""READY__")
                End Select
            Loop
            Close()
            Return ConnectResults.TimeOut
        Catch ex As Exception
            ' Any socket or stream error counts as TimeOut, never as Failed.
            Close()
            Return ConnectResults.TimeOut
        End Try
    End Function

    Public Overrides Function Run(ByVal CommandStr As String, ByVal Timeout As Integer, ByVal Token As CancellationToken, ByVal Answers As IList(Of KeyValuePair(Of Regex, String)), ByRef Output As String) As Integer
        ' Every Telnet command runs through the terminal and its markers, with or without Answers.
        Return m_Terminal.Run(CommandStr, Timeout, Token, Answers, Output)
    End Function

    Private Sub SendLine(ByVal Line As String)
        ' CRLF ends each line for Telnet, and the text is sent as ASCII.
        Dim Data As Byte() = Encoding.ASCII.GetBytes(Line & vbCrLf)
        m_Stream.Write(Data, 0, Data.Length)
    End Sub

    ''' <summary>
    ''' Text received so far, with the option negotiation taken out and answered with refusals.
    ''' </summary>
    Private Function ReadText() As String
        ' DataAvailable keeps the call from blocking; an empty string makes WaitFor sleep and
        ' check its limit.
        If m_Stream Is Nothing OrElse Not m_Stream.DataAvailable Then Return String.Empty
        Dim Count As Integer = m_Stream.Read(m_Buffer, 0, m_Buffer.Length)
        If Count <= 0 Then Return String.Empty
        m_Pending.AddRange(m_Buffer.Take(Count))

        Dim Text As New StringBuilder
        Dim Index As Integer = 0
        Do While Index < m_Pending.Count
            Dim Value As Byte = m_Pending(Index)
            If Value <> IAC Then
                ' Plain bytes become characters one to one, and NUL bytes are dropped.
                If Value <> 0 Then Text.Append(ChrW(Value))
                Index += 1
                Continue Do
            End If
            ' An IAC at the very end stays pending until its next byte arrives.
            If Index + 1 >= m_Pending.Count Then Exit Do
            Dim Verb As Byte = m_Pending(Index + 1)
            ' IAC IAC stands for one data byte of 255.
            If Verb = IAC Then
                Text.Append(ChrW(IAC))
                Index += 2
            ElseIf Verb = DO_ OrElse Verb = DONT OrElse Verb = WILL OrElse Verb = WONT Then
                If Index + 2 >= m_Pending.Count Then Exit Do
                Dim Opt As Byte = m_Pending(Index + 2)
                ' Every request is refused: DO gets WONT and WILL gets DONT, while DONT and WONT
                ' need no reply. Example: FF FD 18 from the device is answered with FF FC 18 and
                ' adds no text.
                If Verb = DO_ Then m_Stream.Write(New Byte() {IAC, WONT, Opt}, 0, 3)
                If Verb = WILL Then m_Stream.Write(New Byte() {IAC, DONT, Opt}, 0, 3)
                Index += 3
            ElseIf Verb = SB Then
                Dim Ending As Integer = -1
                ' Searches for the IAC SE that ends the subnegotiation. Its whole content is
                ' skipped, and an unfinished one waits in m_Pending for more bytes.
                For Look As Integer = Index + 2 To m_Pending.Count - 2
                    If m_Pending(Look) = IAC AndAlso m_Pending(Look + 1) = SE Then
                        Ending = Look
                        Exit For
                    End If
                Next
                If Ending < 0 Then Exit Do
                Index = Ending + 2
            Else
                ' Any other command is two bytes long and is skipped.
                Index += 2
            End If
        Loop
        ' Only decoded bytes are removed, so an unfinished sequence stays at the front for the
        ' next read.
        m_Pending.RemoveRange(0, Index)
        Return Text.ToString
    End Function

    Public Overrides ReadOnly Property IsOpen As Boolean
        Get
            Return m_Client IsNot Nothing AndAlso m_Client.Connected
        End Get
    End Property

    Public Overrides ReadOnly Property IsSecure As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub Close()
        Try
            If m_Client IsNot Nothing Then m_Client.Close()
        Catch ex As Exception
        End Try
        m_Client = Nothing
        m_Stream = Nothing
        m_Terminal = Nothing
        ' Pending bytes of a closed connection must not be decoded as part of the next one.
        m_Pending.Clear()
    End Sub

End Class
