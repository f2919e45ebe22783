Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Values of the TestActive event: which protocol is being tested on which device.
''' </summary>
Public Class TestActiveArgs
    Inherits EventArgs

    Public Property IPAddr As String = ""
    Public Property ProtocolDesc As String = ""

    Public Sub New(ByVal IPAddr As String, ByVal ProtocolDesc As String)
        Me.IPAddr = IPAddr
        Me.ProtocolDesc = ProtocolDesc
    End Sub

End Class

''' <summary>
''' Finds out which services a device answers on: FTP, Telnet, SSH and the TCP file protocol.
''' </summary>
Public Class SecureTest
    Inherits TcpTest

    Public Event TestActive(ByVal sender As Object, ByVal e As TestActiveArgs)

    Public Property SSHPort As Integer = SSH_PORT

    Public Sub New(ByVal LocalIP As IPAddress)
        MyBase.New(LocalIP)
    End Sub

    Public Function PerformTest(ByVal IPAddr As String, ByVal Token As CancellationToken) As SecureResult
        Return PerformTest(IPAddr, Token, False)
    End Function

    ''' <summary>
    ''' Tests each service in turn. SSH counts only when the port sends an SSH greeting. With
    ''' RaiseEvents, TestActive is raised before each test. A cancel stops the tests and sets
    ''' Canceled.
    ''' </summary>
    Public Function PerformTest(ByVal IPAddr As String, ByVal Token As CancellationToken, ByVal RaiseEvents As Boolean) As SecureResult

        Dim Result As New SecureResult
        Result.SSHPort = SSHPort

        Try
            For Each Protocol As ShellProtocols In New ShellProtocols() {ShellProtocols.FTP, ShellProtocols.Telnet, ShellProtocols.SSH2, ShellProtocols.TcpFTP}

                If Token.IsCancellationRequested Then Exit For
                If RaiseEvents Then RaiseEvent TestActive(Me, New TestActiveArgs(IPAddr, GetProtocolDesc(Protocol)))

                Select Case Protocol
                    Case ShellProtocols.FTP
                        Result.HasFTP = (Connect(IPAddr, FTP_PORT, Token) = SocketError.Success)
                    Case ShellProtocols.Telnet
                        Result.HasTelnet = (Connect(IPAddr, TELNET_PORT, Token) = SocketError.Success)
                    Case ShellProtocols.SSH2
                        Result.HasSSH = HasSSHGreeting(IPAddr, Token)
                    Case ShellProtocols.TcpFTP
                        Result.HasTcpFTP = (Connect(IPAddr, TCP_FTP_PORT, Token) = SocketError.Success)
                End Select

            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Result.Canceled = Token.IsCancellationRequested
        Return Result

    End Function

    Private Function HasSSHGreeting(ByVal IPAddr As String, ByVal Token As CancellationToken) As Boolean
        Dim Client As TcpClient = Nothing
        Try
            Client = OpenSocket(IPAddr, SSHPort, Token)
            Client.ReceiveTimeout = CONNECT_TIMEOUT
            Dim Buffer(255) As Byte
            Dim Count As Integer = Client.GetStream.Read(Buffer, 0, Buffer.Length)
            Return Text.Encoding.ASCII.GetString(Buffer, 0, Count).StartsWith("SSH-")
        Catch ex As Exception
            Return False
        Finally
            If Client IsNot Nothing Then Client.Close()
        End Try
    End Function

End Class

''' <summary>
''' Services found by SecureTest.
''' </summary>
Public Class SecureResult

    Public Property Canceled As Boolean = False
    Public Property HasFTP As Boolean = False
    Public Property HasSSH As Boolean = False
    Public Property HasTelnet As Boolean = False
    Friend Property HasTcpFTP As Boolean = False
    Friend Property SSHPort As Integer = SSH_PORT

    ''' <summary>
    ''' The device answers SSH and no FTP. Strict also requires Telnet and the TCP file protocol
    ''' to be closed.
    ''' </summary>
    Public Function IsSecure(ByVal Strict As Boolean) As Boolean
        If Canceled OrElse Not HasSSH OrElse HasFTP Then Return False
        If Strict AndAlso (HasTelnet OrElse HasTcpFTP) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The device answers at least one unsecure service: FTP, Telnet or the TCP file protocol.
    ''' </summary>
    Public Function IsUnsecure() As Boolean
        Return Not Canceled AndAlso (HasFTP OrElse HasTelnet OrElse HasTcpFTP)
    End Function

    ''' <summary>
    ''' One line telling the result of one protocol test, e.g. "FTP (Port 21): Available".
    ''' Insecure stands for FTP, Secure for SSH.
    ''' </summary>
    Public Function ResultString(ByVal Protocol As ShellProtocols) As String
        Dim Found As Boolean
        Dim Port As Integer
        Dim Desc As String
        Select Case Protocol
            Case ShellProtocols.FTP, ShellProtocols.Insecure
                Found = HasFTP : Port = FTP_PORT : Desc = "FTP"
            Case ShellProtocols.Telnet
                Found = HasTelnet : Port = TELNET_PORT : Desc = "Telnet"
            Case ShellProtocols.SSH, ShellProtocols.SSH2, ShellProtocols.Secure, ShellProtocols.SCP, ShellProtocols.SFTP, ShellProtocols.SecureFTP
                Found = HasSSH : Port = SSHPort : Desc = GetProtocolDesc(Protocol)
                If Protocol = ShellProtocols.Secure Then Desc = "SSH"
            Case ShellProtocols.TcpFTP
                Found = HasTcpFTP : Port = TCP_FTP_PORT : Desc = "TCP FTP"
            Case Else
                Return GetProtocolDesc(Protocol) & ": Not Tested"
        End Select
        If Canceled Then Return String.Format("{0} (Port {1}): Canceled", Desc, Port)
        Return String.Format("{0} (Port {1}): {2}", Desc, Port, If(Found, "Available", "Not Available"))
    End Function

End Class
