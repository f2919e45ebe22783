Option Strict On
Option Explicit On

Namespace VIPComm
''' <summary>
''' Beacon item class to hold VIP beacon info on a particular VIP device
''' </summary>
Friend Class clsBeaconItem

    ''' <summary>
    ''' The constructor sets this to Broadcast, and nothing in this class sets another value.
    ''' </summary>
    Private _CommType As BeaconCommTypes
    ''' <summary>
    ''' Commmunication type (broadcast only for now)
    ''' </summary>
    ''' <value>The commtype.</value>
    ''' <returns>BeaconCommTypes.</returns>
    Public Property CommType() As BeaconCommTypes
        Get
            Return _CommType
        End Get
        Set(ByVal value As BeaconCommTypes)
            _CommType = value
        End Set
    End Property

    ''' <summary>
    ''' MsgType decides which field ItemKey returns.
    ''' </summary>
    Private _MsgType As BeaconMsgTypes
    ''' <summary>
    ''' Beacon message type
    ''' </summary>
    ''' <value>The type of the MSG.</value>
    ''' <returns>BeaconMsgTypes.</returns>
    Public Property MsgType() As BeaconMsgTypes
        Get
            Return _MsgType
        End Get
        Set(ByVal value As BeaconMsgTypes)
            _MsgType = value
        End Set
    End Property

    ''' <summary>
    ''' Used as ItemKey when MsgType is VIPDevice.
    ''' </summary>
    Private _MacNum As String
    ''' <summary>
    ''' Mac Id of the VIP
    ''' </summary>
    ''' <value>The MAC num.</value>
    ''' <returns>System.String.</returns>
    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' Used as ItemKey when MsgType is VIPTool.
    ''' </summary>
    Private _BoxName As String
    ''' <summary>
    ''' Name of the app running in the box
    ''' </summary>
    ''' <value>The name of the box.</value>
    ''' <returns>System.String.</returns>
    Public Property BoxName() As String
        Get
            Return _BoxName
        End Get
        Set(ByVal value As String)
            _BoxName = value
        End Set
    End Property
    
    ''' <summary>
    ''' Raw integer with no range check or enumeration applied here.
    ''' </summary>
    Private _DevType As Integer
    ''' <summary>
    ''' Device Type
    ''' </summary>
    ''' <value>The type of the dev.</value>
    ''' <returns>Integer.</returns>
    Public Property DevType() As Integer
        Get
            Return _DevType
        End Get
        Set(ByVal value As Integer)
            _DevType = value
        End Set
    End Property

    Private _IPAddr As String
    ''' <summary>
    ''' IP address of the VIP
    ''' </summary>
    ''' <value>The IP addr.</value>
    ''' <returns>System.String.</returns>
    Public Property IPAddr() As String
        Get
            Return _IPAddr
        End Get
        Set(ByVal value As String)
            _IPAddr = value
        End Set
    End Property

    Private _NetMask As String
    ''' <summary>
    ''' Net mask
    ''' </summary>
    ''' <value>The net mask.</value>
    ''' <returns>System.String.</returns>
    Public Property NetMask() As String
        Get
            Return _NetMask
        End Get
        Set(ByVal value As String)
            _NetMask = value
        End Set
    End Property

    Private _Gateway As String
    ''' <summary>
    ''' Gateway
    ''' </summary>
    ''' <value>The gateway.</value>
    ''' <returns>System.String.</returns>
    Public Property Gateway() As String
        Get
            Return _Gateway
        End Get
        Set(ByVal value As String)
            _Gateway = value
        End Set
    End Property

    Private _SetupPort As Integer
    ''' <summary>
    ''' Setup Tcp/Udp port
    ''' </summary>
    ''' <value>The setup port.</value>
    ''' <returns>Integer.</returns>
    Public Property SetupPort() As Integer
        Get
            Return _SetupPort
        End Get
        Set(ByVal value As Integer)
            _SetupPort = value
        End Set
    End Property

    Private _SetupMcast As String
    ''' <summary>
    ''' Multicast address for VIP msgs
    ''' </summary>
    ''' <value>The setup mcast.</value>
    ''' <returns>System.String.</returns>
    Public Property SetupMcast() As String
        Get
            Return _SetupMcast
        End Get
        Set(ByVal value As String)
            _SetupMcast = value
        End Set
    End Property

    ''' <summary>
    ''' Raw integer with no range check applied here.
    ''' </summary>
    Private _Channels As Integer
    ''' <summary>
    ''' Channel for the VIP
    ''' </summary>
    ''' <value>The channels.</value>
    ''' <returns>Integer.</returns>
    Public Property Channels() As Integer
        Get
            Return _Channels
        End Get
        Set(ByVal value As Integer)
            _Channels = value
        End Set
    End Property

    Private _RevString As String
    ''' <summary>
    ''' Revision String
    ''' </summary>
    ''' <value>The rev string.</value>
    ''' <returns>System.String.</returns>
    Public Property RevString() As String
        Get
            Return _RevString
        End Get
        Set(ByVal value As String)
            _RevString = value
        End Set
    End Property

    ''' <summary>
    ''' Major, minor and build are held as separate integers. Nothing in this class combines them or
    ''' ties them to RevString or PlatformRev.
    ''' </summary>
    Private _SoftwareMajor As Integer
    ''' <summary>
    ''' Software major rev
    ''' </summary>
    ''' <value>The software major.</value>
    ''' <returns>Integer.</returns>
    Public Property SoftwareMajor() As Integer
        Get
            Return _SoftwareMajor
        End Get
        Set(ByVal value As Integer)
            _SoftwareMajor = value
        End Set
    End Property

    Private _SoftwareMinor As Integer
    ''' <summary>
    ''' Software minor rev
    ''' </summary>
    ''' <value>The software minor.</value>
    ''' <returns>Integer.</returns>
    Public Property SoftwareMinor() As Integer
        Get
            Return _SoftwareMinor
        End Get
        Set(ByVal value As Integer)
            _SoftwareMinor = value
        End Set
    End Property

    Private _SoftwareBuild As Integer
    ''' <summary>
    ''' Software build
    ''' </summary>
    ''' <value>The software build.</value>
    ''' <returns>Integer.</returns>
    Public Property SoftwareBuild() As Integer
        Get
            Return _SoftwareBuild
        End Get
        Set(ByVal value As Integer)
            _SoftwareBuild = value
        End Set
    End Property

    Private _ToolVersMajor As Integer
    ''' <summary>
    ''' Tool Version major
    ''' </summary>
    ''' <value>The tool vers major.</value>
    ''' <returns>Integer.</returns>
    Public Property ToolVersMajor() As Integer
        Get
            Return _ToolVersMajor
        End Get
        Set(ByVal value As Integer)
            _ToolVersMajor = value
        End Set
    End Property

    Private _ToolVersMinor As Integer
    ''' <summary>
    ''' Tool version minor
    ''' </summary>
    ''' <value>The tool vers minor.</value>
    ''' <returns>Integer.</returns>
    Public Property ToolVersMinor() As Integer
        Get
            Return _ToolVersMinor
        End Get
        Set(ByVal value As Integer)
            _ToolVersMinor = value
        End Set
    End Property

    Private _PlatformRev As String
    ''' <summary>
    ''' Software platform rev
    ''' </summary>
    ''' <value>The platform rev.</value>
    ''' <returns>System.String.</returns>
    Public Property PlatformRev() As String
        Get
            Return _PlatformRev
        End Get
        Set(ByVal value As String)
            _PlatformRev = value
        End Set
    End Property

    Private _DebugIP As String
    ''' <summary>
    ''' For debug cases in which the central server isn't on the same network as the VIP
    ''' </summary>
    ''' <value>The debug IP.</value>
    ''' <returns>System.String.</returns>
    Public Property DebugIP() As String
        Get
            Return _DebugIP
        End Get
        Set(ByVal value As String)
            _DebugIP = value
        End Set
    End Property

    ''' <summary>
    ''' Every string starts empty rather than Nothing, and every number starts at zero, so callers
    ''' can read any field before a beacon fills it. A new item is a broadcast VIPDevice beacon
    ''' until told otherwise.
    ''' </summary>
    Public Sub New()
        CommType = BeaconCommTypes.Broadcast
        MsgType = BeaconMsgTypes.VIPDevice
        MacNum = ""
        BoxName = ""
        DevType = 0
        IPAddr = ""
        NetMask = ""
        Gateway = ""
        SetupPort = 0
        SetupMcast = ""
        Channels = 0
        RevString = ""
        SoftwareMajor = 0
        SoftwareMinor = 0
        SoftwareBuild = 0
        ToolVersMajor = 0
        ToolVersMinor = 0
        PlatformRev = ""

        DebugIP = ""

    End Sub

    ''' <summary>
    ''' Identifies the beacon source: the MAC for a device beacon and the box name for a tool
    ''' beacon. Changing MsgType, MacNum or BoxName after an item is stored under this key changes
    ''' the key it would report.
    ''' </summary>
    Public ReadOnly Property ItemKey() As String
        Get
            Dim RetVal As String
            Select Case MsgType
                Case BeaconMsgTypes.VIPDevice : RetVal = _MacNum
                Case BeaconMsgTypes.VIPTool : RetVal = _BoxName
                ' Any other message type gives an empty key, so all such items share one key
                ' value.
                Case Else : RetVal = ""
            End Select

            Return RetVal

        End Get
    End Property

End Class


End Namespace
