' Device stand-in (not part of the product): plays a hardware device of the suite on a loopback
' address so that the main program and CAPDebugger can be run without devices.
'
' TcpFileServer: the device's TCP file protocol as VoipShell's TcpFileClient.vb defines it (port
' 4120 by default). One ASCII line per request, ending in LF; answers start with OK or ERR:
'   LOGIN password        -> OK | ERR text   (the password plain or as its SHA-256 hex)
'   GET name              -> OK size, then size bytes | ERR MISSING | ERR text
'   PUT name size, bytes  -> OK | ERR text
'   QUIT                  -> the connection is closed
' Names are taken from the device's storage folder (/data); a name with a path is a device path.

Public Class TcpFileServer
    Implements IDisposable

    Private Const STORAGE_DIR As String = "/data"
    Private ReadOnly m_Device As StandInDevice
    Private ReadOnly m_Listener As TcpListener
    Private m_Closed As Boolean

    Public Sub New(ByVal Device As StandInDevice)
        m_Device = Device
        m_Listener = New TcpListener(Program.LoopbackAddress(Device.IPAddr), Device.GetInt("TcpFilePort", 4120))
        m_Listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
    End Sub

    Public Sub Start()
        m_Listener.Start()
        Dim Acceptor As New Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = m_Device.Name & " tcp files"}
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
                Console.WriteLine("[{0}] tcp files: {1}", m_Device.Name, ex.Message)
            End Try
        Loop
    End Sub

    Private Sub RunSession(ByVal Client As TcpClient)
        Try
            Using Client
                Dim Stream As NetworkStream = Client.GetStream
                Dim LoggedIn As Boolean = False
                Do
                    Dim Line As String = ReadLine(Stream)
                    If Line Is Nothing Then Exit Do
                    Dim Space As Integer = Line.IndexOf(" "c)
                    Dim Verb As String = If(Space < 0, Line, Line.Substring(0, Space)).ToUpperInvariant
                    Dim Rest As String = If(Space < 0, "", Line.Substring(Space + 1))

                    If Verb = "QUIT" Then Exit Do
                    If Verb = "LOGIN" Then
                        LoggedIn = m_Device.CheckPassword(Rest, True)
                        If Not LoggedIn Then m_Device.Log("tcp files: login refused")
                        WriteLine(Stream, If(LoggedIn, "OK", "ERR Login incorrect"))
                    ElseIf Not LoggedIn Then
                        WriteLine(Stream, "ERR Not logged in")
                    ElseIf Verb = "GET" Then
                        Dim FilePath As String = m_Device.LocalPath(Rest, STORAGE_DIR)
                        If File.Exists(FilePath) Then
                            Dim Data() As Byte = File.ReadAllBytes(FilePath)
                            WriteLine(Stream, "OK " & Data.Length)
                            Stream.Write(Data, 0, Data.Length)
                        Else
                            WriteLine(Stream, "ERR MISSING")
                        End If
                    ElseIf Verb = "PUT" Then
                        Dim SizePos As Integer = Rest.LastIndexOf(" "c)
                        Dim Size As Long
                        If SizePos < 1 OrElse Not Long.TryParse(Rest.Substring(SizePos + 1), Size) Then
                            WriteLine(Stream, "ERR Bad request")
                            Exit Do
                        End If
                        Dim Name As String = Rest.Substring(0, SizePos)
                        Dim FilePath As String = m_Device.LocalPath(Name, STORAGE_DIR)
                        Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
                        Using Output As FileStream = File.Create(FilePath)
                            Dim Buffer(8191) As Byte
                            Do While Size > 0
                                Dim Count As Integer = Stream.Read(Buffer, 0, CInt(Math.Min(Buffer.Length, Size)))
                                If Count <= 0 Then Throw New IOException("Connection closed during transfer")
                                Output.Write(Buffer, 0, Count)
                                Size -= Count
                            Loop
                        End Using
                        m_Device.Log("tcp files: put " & StandInDevice.NormalizeDevicePath(Name, STORAGE_DIR))
                        WriteLine(Stream, "OK")
                    Else
                        WriteLine(Stream, "ERR Unknown request")
                    End If
                Loop
            End Using
        Catch ex As Exception
            If Not m_Closed Then Console.WriteLine("[{0}] tcp files session: {1}", m_Device.Name, ex.Message)
        End Try
    End Sub

    Private Shared Function ReadLine(ByVal Stream As NetworkStream) As String
        Dim Line As New List(Of Byte)
        Do
            Dim Value As Integer = Stream.ReadByte()
            If Value < 0 Then Return Nothing
            If Value = 10 Then Exit Do
            If Value <> 13 Then Line.Add(CByte(Value))
        Loop
        Return Encoding.ASCII.GetString(Line.ToArray)
    End Function

    Private Shared Sub WriteLine(ByVal Stream As NetworkStream, ByVal Line As String)
        Dim Data() As Byte = Encoding.ASCII.GetBytes(Line & vbLf)
        Stream.Write(Data, 0, Data.Length)
    End Sub

End Class
