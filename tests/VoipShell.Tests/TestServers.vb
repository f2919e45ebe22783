Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Servers on 127.0.0.1 for the tests. The FTP server (Debian's python3-pyftpdlib) is started by
''' the test itself; the SSH server is the one .ci/run starts: sshd on 127.0.0.1:2222 with the user
''' vsshelltest / Shell-Test-1.
''' </summary>
Friend Module TestServers

    Public Const HOST As String = "127.0.0.1"
    Public Const SSH_TEST_PORT As Integer = 2222
    Public Const SSH_USER As String = "vsshelltest"
    Public Const SSH_PASSWD As String = "Shell-Test-1"
    Public Const FTP_USER As String = "device"
    Public Const FTP_PASSWD As String = "Ftp-Test-1"

    ''' <summary>
    ''' Binding to port 0 lets the OS choose a free port; it is released before return, so another
    ''' process could take it before the caller binds it.
    ''' </summary>
    Public Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Return Port
    End Function

    Public Function NewTempDir() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call yields a new, unique
        ' folder name.
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "voipshell_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Dir)
        Return Dir
    End Function

    ''' <summary>
    ''' Builds shell settings for the local sshd with one password to try and a 10-second secure
    ''' timeout.
    ''' </summary>
    Public Function SshSettings(ByVal Passwd As String) As VoipShell.ShellSettings
        Dim Settings As New VoipShell.ShellSettings(New VoipShell.ShellOptions)
        Settings.IPAddr = HOST
        Settings.SSHPort = SSH_TEST_PORT
        Settings.UserName = SSH_USER
        Settings.SecurityParams.UseSecure = True
        Settings.SetSecureTimeoutFromSecs(10)
        Settings.PasswdList.Add(Passwd)
        Return Settings
    End Function

End Module

''' <summary>
''' A pyftpdlib FTP server serving a temporary folder, stopped and removed on Dispose.
''' </summary>
Friend Class FtpServer
    Implements IDisposable

    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly RootDir As String = NewTempDir()
    Private ReadOnly m_Process As Process

    Public Sub New()
        ' The pyftpdlib options set the listening interface, the port, write permission, the
        ' served folder, and the single user and password.
        Dim Info As New ProcessStartInfo("/usr/bin/python3", String.Format("-m pyftpdlib -i {0} -p {1} -w -d ""{2}"" -u {3} -P {4}", HOST, Port, RootDir, FTP_USER, FTP_PASSWD))
        Info.UseShellExecute = False
        Info.RedirectStandardError = True
        Info.RedirectStandardOutput = True
        m_Process = Process.Start(Info)
        ' Reading both redirected streams asynchronously keeps the pipes drained, so a full output
        ' buffer cannot block the server.
        m_Process.BeginErrorReadLine()
        m_Process.BeginOutputReadLine()
        ' Polls every 100 ms for up to 10 seconds; if the port never answers, the constructor
        ' still returns and the tests fail at OpenConnection.
        Dim Limit As DateTime = DateTime.Now.AddSeconds(10)
        Do Until New VoipShell.TcpTest(Nothing).Connect(HOST, Port, Nothing) = SocketError.Success OrElse DateTime.Now > Limit
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Public Function Settings(ByVal Passwd As String) As VoipShell.ClientSettings
        Return New VoipShell.ClientSettings With {.IPAddr = HOST, .Port = Port, .Protocol = VoipShell.ShellProtocols.Insecure,
            .UserName = FTP_USER, .Password = Passwd, .ConnectTimeout = 5000, .CommandTimeout = 5000}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Errors while killing or waiting are ignored, so the served folder is still deleted.
        Try
            If Not m_Process.HasExited Then m_Process.Kill()
            m_Process.WaitForExit(5000)
        Catch ex As Exception
        End Try
        Directory.Delete(RootDir, True)
    End Sub

End Class
