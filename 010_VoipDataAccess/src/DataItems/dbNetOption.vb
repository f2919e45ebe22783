' Holds a set of network option values (ports, a control address, multicast TTL and scan flag, FTP
' mode, debug group and port, router port, per-protocol connect timeouts, worker-thread count) as
' plain read/write properties. Every setter except MaxThreads stores its value unchanged.
' MaxThreads passes its value through the shared FixMaxThreads, so the stored thread count stays
' between 1 and TOTAL_MAX_THREADS. A new instance starts with ports and timeouts at 0, strings
' empty, flags False, FTPMode passive and MaxThreads at DEF_MAX_THREADS.
Option Strict On
Option Explicit On

Namespace DataItems
Public Class dbNetOption
    ''' <summary>
    ''' The two FTP mode values, 0 and 1, that FTPMode is meant to hold.
    ''' </summary>
    Public Const FTP_PASSIVE As Integer = 0
    Public Const FTP_ACTIVE As Integer = 1
    ''' <summary>
    ''' FTPMode is not checked against FTP_PASSIVE or FTP_ACTIVE, so any integer set on it is kept as
    ''' given.
    ''' </summary>
    Public Const DEF_FTP_MODE As Integer = FTP_PASSIVE
    ''' <summary>
    ''' TOTAL_MAX_THREADS (50) is the ceiling FixMaxThreads clamps to. DEF_MAX_THREADS (20) is both
    ''' the starting thread count and the value used for any request of zero or less.
    ''' </summary>
    Public Const TOTAL_MAX_THREADS As Integer = 50
    Public Const DEF_MAX_THREADS As Integer = 20

    ''' <summary>
    ''' Ports are plain Integers stored as given, so nothing here limits them to the 0 to 65535 port
    ''' range or rejects negatives.
    ''' </summary>
    Private _NetworkPort As Integer = 0
    Private _ControlAddress As String = ""
    ''' <summary>
    ''' Because TTL is a Byte, the type limits it to 0 to 255. Under Option Strict a caller holding
    ''' an Integer must convert explicitly, and CByte throws OverflowException for values outside
    ''' that range.
    ''' </summary>
    Private _TTL As Byte = 0
    Private _MulticastScan As Boolean = False
    Private _FTPMode As Integer = DEF_FTP_MODE
    Private _SecNetworkPort As Integer = 0
    Private _IncSecPort As Boolean = False
    Private _DebugMcast As String = ""
    Private _DebugPort As Integer = 0
    Private _RouterPort As Integer = 0
    Private _IncRouterPort As Boolean = False

    ''' <summary>
    ''' Connect timeouts in seconds default to 0 and are stored unchecked, so 0 and negative values
    ''' pass through to whatever reads them.
    ''' </summary>
    Private _FTPConnectSeconds As Integer = 0
    Private _SSHConnectSeconds As Integer = 0
    Private _SCPConnectSeconds As Integer = 0
    Private _SFTPConnectSeconds As Integer = 0

    ''' <summary>
    ''' Written only through the MaxThreads setter in this class, so after construction it always
    ''' holds a value between 1 and 50.
    ''' </summary>
    Private m_MaxThreads As Integer = DEF_MAX_THREADS

    Public Property NetworkPort() As Integer
        Get
            Return _NetworkPort
        End Get
        Set(ByVal value As Integer)
            _NetworkPort = value
        End Set
    End Property
    Public Property ControlAddress() As String
        Get
            Return _ControlAddress
        End Get
        Set(ByVal value As String)
            _ControlAddress = value
        End Set
    End Property
    Public Property TTL() As Byte
        Get
            Return _TTL
        End Get
        Set(ByVal value As Byte)
            _TTL = value
        End Set
    End Property
    Public Property MulticastScan() As Boolean
        Get
            Return _MulticastScan
        End Get
        Set(ByVal value As Boolean)
            _MulticastScan = value
        End Set
    End Property
    Public Property FTPMode() As Integer
        Get
            Return _FTPMode
        End Get
        Set(ByVal value As Integer)
            _FTPMode = value
        End Set
    End Property
    Public Property SecNetworkPort() As Integer
        Get
            Return _SecNetworkPort
        End Get
        Set(ByVal value As Integer)
            _SecNetworkPort = value
        End Set
    End Property
    Public Property IncSecPort() As Boolean
        Get
            Return _IncSecPort
        End Get
        Set(ByVal value As Boolean)
            _IncSecPort = value
        End Set
    End Property
    Public Property DebugMcast() As String
        Get
            Return _DebugMcast
        End Get
        Set(ByVal value As String)
            _DebugMcast = value
        End Set
    End Property
    Public Property DebugPort() As Integer
        Get
            Return _DebugPort
        End Get
        Set(ByVal value As Integer)
            _DebugPort = value
        End Set
    End Property
    Public Property RouterPort() As Integer
        Get
            Return _RouterPort
        End Get
        Set(ByVal value As Integer)
            _RouterPort = value
        End Set
    End Property
    Public Property IncRouterPort() As Boolean
        Get
            Return _IncRouterPort
        End Get
        Set(ByVal value As Boolean)
            _IncRouterPort = value
        End Set
    End Property
    Public Property FTPConnectSeconds() As Integer
        Get
            Return _FTPConnectSeconds
        End Get
        Set(ByVal value As Integer)
            _FTPConnectSeconds = value
        End Set
    End Property
    Public Property SSHConnectSeconds() As Integer
        Get
            Return _SSHConnectSeconds
        End Get
        Set(ByVal value As Integer)
            _SSHConnectSeconds = value
        End Set
    End Property
    Public Property SCPConnectSeconds() As Integer
        Get
            Return _SCPConnectSeconds
        End Get
        Set(ByVal value As Integer)
            _SCPConnectSeconds = value
        End Set
    End Property
    Public Property SFTPConnectSeconds() As Integer
        Get
            Return _SFTPConnectSeconds
        End Get
        Set(ByVal value As Integer)
            _SFTPConnectSeconds = value
        End Set
    End Property

    Public Property MaxThreads As Integer
        Get
            Return m_MaxThreads
        End Get

        Set(ByVal Value As Integer)
            ' Normalises before storing. Setting 0 or -3 stores 20, setting 75 stores 50, and
            ' setting 35 stores 35.
            m_MaxThreads = FixMaxThreads(Value)
        End Set
    End Property

    ''' <summary>
    ''' Shared so a thread count can be normalised without an instance, for example when read from
    ''' storage. A value of zero or less falls back to the default (20) rather than to the lowest
    ''' valid count (1). A value above 50 is cut to exactly 50.
    ''' </summary>
    Public Shared Function FixMaxThreads(ByVal NumThreads As Integer) As Integer
        Try
            Dim returnVal As Integer
            returnVal = NumThreads
            If (NumThreads <= 0) Then
                returnVal = DEF_MAX_THREADS
            ElseIf (NumThreads > TOTAL_MAX_THREADS) Then
                returnVal = TOTAL_MAX_THREADS
            End If
            Return returnVal
        Catch ex As Exception
            Return DEF_MAX_THREADS
        End Try
    End Function
End Class
End Namespace
