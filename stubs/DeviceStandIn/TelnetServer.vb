' Device stand-in (not part of the product): plays a hardware device of the suite on a loopback
' address so that the main program and CAPDebugger can be run without devices.
'
' TelnetServer: the device's Telnet command line. It asks "login:" and "Password:", checks them
' against standin.ini (UserName, Password/PasswordCrypt), then shows the prompt "# " and runs each
' line with MiniShell, confined to the device folder. It offers no Telnet options and does not echo.

Public Class TelnetServer
    Implements IDisposable

    Private Const PROMPT As String = "# "
    Private ReadOnly m_Device As StandInDevice
    Private ReadOnly m_Listener As TcpListener
    Private m_Closed As Boolean

    Public Sub New(ByVal Device As StandInDevice)
        m_Device = Device
        m_Listener = New TcpListener(Program.LoopbackAddress(Device.IPAddr), Device.GetInt("TelnetPort", 23))
        m_Listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
    End Sub

    Public Sub Start()
        m_Listener.Start()
        Dim Acceptor As New Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = m_Device.Name & " telnet"}
        Acceptor.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Closed = True
        m_Listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Do Until m_Closed
            Try
                Dim Client As TcpClient = m_Listener.AcceptTcpClient()
                Dim Session As New Thread(Sub() RunSession(Client)) With {.IsBackground = True}
                Session.Start()
            Catch ex As Exception
                If m_Closed Then Exit Do
                Console.WriteLine("[{0}] telnet: {1}", m_Device.Name, ex.Message)
            End Try
        Loop
    End Sub

    Private Sub RunSession(ByVal Client As TcpClient)
        Try
            Using Client
                Dim Stream As NetworkStream = Client.GetStream
                Dim Out As New TerminalWriter(Stream)
                Dim ReadLine As Func(Of String) = Function() ReadTerminalLine(Stream)

                Dim LoggedIn As Boolean = False
                For Attempt As Integer = 1 To 3
                    Out.Write(vbLf & m_Device.BoxName.Replace(" ", "_") & " login: ")
                    Out.Flush()
                    Dim User As String = ReadLine()
                    If User Is Nothing Then Exit Sub
                    Out.Write("Password: ")
                    Out.Flush()
                    Dim Passwd As String = ReadLine()
                    If Passwd Is Nothing Then Exit Sub
                    If m_Device.CheckUser(User) AndAlso m_Device.CheckPassword(Passwd, False) Then
                        LoggedIn = True
                        Exit For
                    End If
                    m_Device.Log(String.Format("telnet: login refused for '{0}'", User.Trim))
                    Out.Write(vbLf & "Login incorrect" & vbLf)
                Next
                If Not LoggedIn Then Exit Sub

                Dim Shell As New MiniShell(m_Device, ReadLine)
                Do
                    Out.Write(PROMPT)
                    Out.Flush()
                    Dim Line As String = ReadLine()
                    If Line Is Nothing Then Exit Do
                    If Line.Trim.Length = 0 Then Continue Do
                    If Line.Trim = "exit" OrElse Line.Trim = "logout" Then Exit Do
                    Dim Shown As String = ShownCommand(Line)
                    If Shown IsNot Nothing Then m_Device.Log("telnet: " & Shown)
                    Shell.Execute(Line, Out)
                    If Shell.ExitRequested Then Exit Do
                Loop
            End Using
        Catch ex As Exception
            If Not m_Closed Then Console.WriteLine("[{0}] telnet session: {1}", m_Device.Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The command of a line for the log: the markers VoipShell frames its commands with are left
    ''' out, and its ready check is not logged.
    ''' </summary>
    Private Shared Function ShownCommand(ByVal Line As String) As String
        Const BEGIN_MARK As String = "echo __VS""""BEGIN__; ("
        Const END_MARK As String = "); echo __VS""""END__$?"
        If Line.Contains("__VS""""READY__") Then Return Nothing
        If Line.StartsWith(BEGIN_MARK) AndAlso Line.EndsWith(END_MARK) Then
            Return Line.Substring(BEGIN_MARK.Length, Line.Length - BEGIN_MARK.Length - END_MARK.Length)
        End If
        Return Line
    End Function

    ''' <summary>
    ''' The next line the client sent, without CR/LF and Telnet commands; Nothing at the end.
    ''' </summary>
    Private Shared Function ReadTerminalLine(ByVal Stream As NetworkStream) As String
        Dim Line As New List(Of Byte)
        Do
            Dim Value As Integer = Stream.ReadByte()
            If Value < 0 Then Return If(Line.Count > 0, Encoding.UTF8.GetString(Line.ToArray), Nothing)
            If Value = 255 Then
                'IAC: skip the command (and its option byte)
                Dim Verb As Integer = Stream.ReadByte()
                If Verb >= 251 AndAlso Verb <= 254 Then Stream.ReadByte()
                Continue Do
            End If
            If Value = 10 Then Exit Do
            If Value <> 13 AndAlso Value <> 0 Then Line.Add(CByte(Value))
        Loop
        Return Encoding.UTF8.GetString(Line.ToArray)
    End Function

    ''' <summary>
    ''' Writes to the client with CR LF line ends.
    ''' </summary>
    Private Class TerminalWriter
        Inherits TextWriter

        Private ReadOnly m_Stream As Stream
        Private ReadOnly m_Pending As New StringBuilder

        Public Sub New(ByVal Target As Stream)
            m_Stream = Target
        End Sub

        Public Overrides ReadOnly Property Encoding As Encoding
            Get
                Return Encoding.UTF8
            End Get
        End Property

        Public Overrides Sub Write(ByVal value As Char)
            SyncLock m_Pending
                If value = ControlChars.Lf Then m_Pending.Append(ControlChars.Cr)
                If value <> ControlChars.Cr Then m_Pending.Append(value)
            End SyncLock
        End Sub

        Public Overrides Sub Flush()
            Dim Data() As Byte
            SyncLock m_Pending
                Data = Encoding.UTF8.GetBytes(m_Pending.ToString)
                m_Pending.Clear()
            End SyncLock
            If Data.Length > 0 Then m_Stream.Write(Data, 0, Data.Length)
        End Sub
    End Class

End Class
