Imports System.Net

''' <summary>
''' Everything CommandShell needs to reach one device and run its commands. Timeouts are in
''' milliseconds.
''' </summary>
Public Class ShellSettings

    Private m_Options As ShellOptions

    Public Property IPAddr As String = ""
    'Local address the sockets bind to; Any lets the system choose
    Public Property LocalIP As IPAddress = IPAddress.Any
    'Passwords tried in order until the device accepts one
    Public Property PasswdList As List(Of String) = New List(Of String)
    Public Property SecurityParams As SecureParams = New SecureParams
    Public Property Token As CancellationToken = Nothing
    'Connect and reply timeout for secure (SSH) sessions
    Public Property SecureTimeout As Integer = 60000
    'Connect and reply timeout for unsecure (Telnet) sessions
    Friend Property NormalTimeout As Integer = 10000
    'Time allowed for long commands: copies, extraction, firmware programming
    Friend Property UpdateTimeout As Integer = 90000
    Public Property PlatformTag As String = ""
    'Keep the session open between the commands of one CommandShell
    Public Property KeepOpen As Boolean = False
    Public Property UserName As String = ""
    'Device command that resets it; blank uses reboot
    Public Property ResetCommand As String = ""
    'Flush the file systems (sync) after files have changed
    Public Property RequireSync As Boolean = False
    'Remove uploaded files once they have been used
    Public Property ForceCleanup As Boolean = False
    'Extracted files get the current time instead of the time stored in the archive
    Public Property ForceTarTime As Boolean = False
    'Terminal control sequences and blank lines are removed from command output
    Public Property AutoProcessing As Boolean = False
    'Size of the read buffer of a session
    Public Property BufferSize As Integer = 4096
    'Service ports of the device
    Public Property SSHPort As Integer = SSH_PORT
    Public Property TelnetPort As Integer = TELNET_PORT

    Private m_KeepAlive As Boolean = False

    Public Sub New(ByVal Options As ShellOptions)
        If Options Is Nothing Then
            m_Options = New ShellOptions
        Else
            m_Options = Options.Clone
        End If
    End Sub

    Friend ReadOnly Property Options As ShellOptions
        Get
            Return m_Options
        End Get
    End Property

    Friend ReadOnly Property KeepAlive As Boolean
        Get
            Return m_KeepAlive
        End Get
    End Property

    ''' <summary>
    ''' Sends keep-alive messages on the session, for commands that stay silent for a long time.
    ''' </summary>
    Public Sub EnableKeepAlive()
        m_KeepAlive = True
    End Sub

    ''' <summary>
    ''' Sets SecureTimeout from seconds; zero or less leaves it unchanged.
    ''' </summary>
    Public Sub SetSecureTimeoutFromSecs(ByVal Seconds As Integer)
        If Seconds > 0 Then SecureTimeout = Seconds * 1000
    End Sub

    ''' <summary>
    ''' Sets UpdateTimeout from seconds; zero or less leaves it unchanged.
    ''' </summary>
    Public Sub SetUpdateTimeoutFromSecs(ByVal Seconds As Integer)
        If Seconds > 0 Then UpdateTimeout = Seconds * 1000
    End Sub

End Class
