' Holds one record of panel and endpoint settings as a flat set of read/write properties. Each
' property is backed by a private field that starts as an empty string, zero or False. No property
' checks, converts or links to another, so an object built with New and never assigned reports
' those defaults for every setting. Unlike dbLSSRelay, dbNAC and dbZoneAnnunciator, this class
' does not inherit dbLSSResource, even though it also carries a MacNum. Code written against
' dbLSSResource therefore cannot accept it.
Namespace DataItemsLSS
Public Class dbLSSProperty
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string calls on it are harmless before it
    ''' is assigned. The setter still accepts Nothing and stores it unchanged.
    ''' </summary>
    Private _MacNum As String = ""
    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property
    ''' <summary>
    ''' This class gives the interface and protocol integers no meaning. Zero is the unset default,
    ''' and any integer, including a negative one, is stored as given.
    ''' </summary>
    Private _PanelInterface As Integer = 0
    Public Property PanelInterface() As Integer
        Get
            Return _PanelInterface
        End Get
        Set(ByVal value As Integer)
            _PanelInterface = value
        End Set
    End Property
    Private _PanelProtocol As Integer = 0
    Public Property PanelProtocol() As Integer
        Get
            Return _PanelProtocol
        End Get
        Set(ByVal value As Integer)
            _PanelProtocol = value
        End Set
    End Property
    ''' <summary>
    ''' Address and port are kept apart, and neither is parsed or range checked. A PanelIP of any
    ''' text is accepted, and so is a PanelPort outside 0 to 65535.
    ''' </summary>
    Private _PanelIP As String = ""
    Public Property PanelIP() As String
        Get
            Return _PanelIP
        End Get
        Set(ByVal value As String)
            _PanelIP = value
        End Set
    End Property
    Private _PanelPort As Integer = 0
    Public Property PanelPort() As Integer
        Get
            Return _PanelPort
        End Get
        Set(ByVal value As Integer)
            _PanelPort = value
        End Set
    End Property
    Private _PanelSerialFormat As String = ""
    Public Property PanelSerialFormat() As String
        Get
            Return _PanelSerialFormat
        End Get
        Set(ByVal value As String)
            _PanelSerialFormat = value
        End Set
    End Property
    ''' <summary>
    ''' The message number and the audio group are independent values, and setting one never updates
    ''' the other.
    ''' </summary>
    Private _EvacAllMsgID As Integer = 0
    Public Property EvacAllMsgID() As Integer
        Get
            Return _EvacAllMsgID
        End Get
        Set(ByVal value As Integer)
            _EvacAllMsgID = value
        End Set
    End Property
    Private _EvacAllAudioGrp As String = ""
    Public Property EvacAllAudioGrp() As String
        Get
            Return _EvacAllAudioGrp
        End Get
        Set(ByVal value As String)
            _EvacAllAudioGrp = value
        End Set
    End Property
    ''' <summary>
    ''' Every boolean switch from here down defaults to False, so a fresh object has each of these
    ''' options off until a caller sets it.
    ''' </summary>
    Private _TrackPanelSilence As Boolean = False
    Public Property TrackPanelSilence() As Boolean
        Get
            Return _TrackPanelSilence
        End Get
        Set(ByVal value As Boolean)
            _TrackPanelSilence = value
        End Set
    End Property
    Private _PulseFACPSilenceRelay As Boolean = False
    Public Property PulseFACPSilenceRelay() As Boolean
        Get
            Return _PulseFACPSilenceRelay
        End Get
        Set(ByVal value As Boolean)
            _PulseFACPSilenceRelay = value
        End Set
    End Property
    Private _UseTamperSwitch As Boolean = False
    Public Property UseTamperSwitch() As Boolean
        Get
            Return _UseTamperSwitch
        End Get
        Set(ByVal value As Boolean)
            _UseTamperSwitch = value
        End Set
    End Property
    Private _UseKeyDisableSwitch As Boolean = False
    Public Property UseKeyDisableSwitch() As Boolean
        Get
            Return _UseKeyDisableSwitch
        End Get
        Set(ByVal value As Boolean)
            _UseKeyDisableSwitch = value
        End Set
    End Property
    Private _EndpointFunction As Integer = 0
    Public Property EndpointFunction() As Integer
        Get
            Return _EndpointFunction
        End Get
        Set(ByVal value As Integer)
            _EndpointFunction = value
        End Set
    End Property
    Private _StopStreamOnPage As Boolean = False
    Public Property StopStreamOnPage() As Boolean
        Get
            Return _StopStreamOnPage
        End Get
        Set(ByVal value As Boolean)
            _StopStreamOnPage = value
        End Set
    End Property
    Private _DisableManPageOnACFail As Boolean = False
    Public Property DisableManPageOnACFail() As Boolean
        Get
            Return _DisableManPageOnACFail
        End Get
        Set(ByVal value As Boolean)
            _DisableManPageOnACFail = value
        End Set
    End Property
    ''' <summary>
    ''' Priority and timeout default to 0, and this class gives them no unit and no bounds. A caller
    ''' reading 0 cannot tell an unset value from a deliberate zero.
    ''' </summary>
    Private _CtrlPriority As Integer = 0
    Public Property CtrlPriority() As Integer
        Get
            Return _CtrlPriority
        End Get
        Set(ByVal value As Integer)
            _CtrlPriority = value
        End Set
    End Property
    Private _CtrlRequestTimeout As Integer = 0
    Public Property CtrlRequestTimeout() As Integer
        Get
            Return _CtrlRequestTimeout
        End Get
        Set(ByVal value As Integer)
            _CtrlRequestTimeout = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as a string, like MacNum, and empty until assigned.
    ''' </summary>
    Private _PrimACU As String = ""
    Public Property PrimACU() As String
        Get
            Return _PrimACU
        End Get
        Set(ByVal value As String)
            _PrimACU = value
        End Set
    End Property
    Private _DisplayAllEvents As Boolean = False
    Public Property DisplayAllEvents() As Boolean
        Get
            Return _DisplayAllEvents
        End Get
        Set(ByVal value As Boolean)
            _DisplayAllEvents = value
        End Set
    End Property
End Class
End Namespace
