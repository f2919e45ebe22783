Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Tries a TCP connection to one port of a device and reports how it went.
''' </summary>
Public Class TcpTest

    'Time allowed for one connection attempt
    Protected Const CONNECT_TIMEOUT As Integer = 5000

    Protected m_LocalIP As IPAddress = IPAddress.Any

    Public Sub New(ByVal LocalIP As IPAddress)
        If LocalIP IsNot Nothing Then m_LocalIP = LocalIP
    End Sub

    ''' <summary>
    ''' Connects to IPAddr:Port and closes again. Returns Success when the port accepted the
    ''' connection, ConnectionRefused when the device refused it, TimedOut when nothing answered in
    ''' time and OperationAborted when Token was canceled.
    ''' </summary>
    Public Function Connect(ByVal IPAddr As String, ByVal Port As Integer, ByVal Token As CancellationToken) As SocketError
        Dim Client As TcpClient = Nothing
        Try
            Client = OpenSocket(IPAddr, Port, Token)
            Return SocketError.Success
        Catch ex As SocketException
            Return ex.SocketErrorCode
        Catch ex As OperationCanceledException
            Return SocketError.OperationAborted
        Catch ex As TimeoutException
            Return SocketError.TimedOut
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return SocketError.SocketError
        Finally
            If Client IsNot Nothing Then Client.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens a connected socket or throws: SocketException for a refused or unreachable port,
    ''' TimeoutException when nothing answered, OperationCanceledException on cancel.
    ''' </summary>
    Protected Function OpenSocket(ByVal IPAddr As String, ByVal Port As Integer, ByVal Token As CancellationToken) As TcpClient
        Return ConnectTcp(IPAddr, Port, m_LocalIP, CONNECT_TIMEOUT, Token)
    End Function

    ''' <summary>
    ''' Opens a TCP connection from LocalIP within Timeout milliseconds; shared by the tests, the
    ''' file clients and the shell.
    ''' </summary>
    Friend Shared Function ConnectTcp(ByVal IPAddr As String, ByVal Port As Integer, ByVal LocalIP As IPAddress, ByVal Timeout As Integer, ByVal Token As CancellationToken) As TcpClient

        Dim Addr As IPAddress = Nothing
        If Not IPAddress.TryParse(IPAddr, Addr) Then
            Addr = Dns.GetHostAddresses(IPAddr)(0)
        End If

        Dim Client As New TcpClient(Addr.AddressFamily)
        Try
            If LocalIP IsNot Nothing AndAlso Not LocalIP.Equals(IPAddress.Any) AndAlso LocalIP.AddressFamily = Addr.AddressFamily Then
                Client.Client.Bind(New IPEndPoint(LocalIP, 0))
            End If

            Dim ConnectTask = Client.ConnectAsync(Addr, Port)
            Dim Waited As Integer = 0
            Do While Not ConnectTask.Wait(50)
                Token.ThrowIfCancellationRequested()
                Waited += 50
                If Timeout > 0 AndAlso Waited >= Timeout Then Throw New TimeoutException("Connection timed out")
            Loop
            Return Client

        Catch ex As AggregateException
            Client.Close()
            If TypeOf ex.InnerException Is SocketException Then Throw ex.InnerException
            Throw New SocketException(CInt(SocketError.SocketError))
        Catch
            Client.Close()
            Throw
        End Try

    End Function

End Class
