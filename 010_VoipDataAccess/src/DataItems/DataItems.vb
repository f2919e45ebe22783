' Plain data holders for per-device settings, each carrying a MacNum string, with every field
' starting as an empty string, zero or False until a caller assigns it. Almost all members are
' simple get/set properties with no range checks, so callers must supply sensible values
' themselves. dbSIPControl can force its start key to a usable value on the SIP trunk channel.
' dbSIPExtension packs its two announce flags into one integer code and unpacks it again.
' dbSIPServer and dbSynAppsMain can hand out shallow copies of themselves. No state is shared
' between classes or instances.
Option Strict On
Option Explicit On

Namespace DataItems

#Region " SIP Items "
    ''' <summary>
    ''' Keypad, relay and switch settings for one MacNum and channel. Only StartKey is ever checked
    ''' or altered by the class, and only through Validate; every other field is stored exactly as
    ''' given.
    ''' </summary>
    Public Class dbSIPControl
        Private _MacNum As String = ""
        Private _Channel As Integer = 0

        ''' <summary>
        ''' All key and activate/deactivate strings default to empty, and no setter checks their
        ''' content or length.
        ''' </summary>
        Private _PassCode As String = ""
        Private _StartKey As String = ""
        Private _RelayKey As String = ""
        Private _RelayActivate As String = ""
        Private _RelayDeactivate As String = ""
        Private _SwitchKey As String = ""
        Private _SwitchActivate As String = ""
        Private _SwitchDeactivate As String = ""
        ''' <summary>
        ''' Both timeouts accept any Integer, including zero or negative values; the class never
        ''' reads them.
        ''' </summary>
        Private _FirstKeyTimeout As Integer = 0
        Private _InterKeyTimeout As Integer = 0
        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property Channel() As Integer
            Get
                Return _Channel
            End Get
            Set(ByVal value As Integer)
                _Channel = value
            End Set
        End Property

        Property PassCode() As String
            Get
                Return _PassCode
            End Get
            Set(ByVal value As String)
                _PassCode = value
            End Set
        End Property
        Property StartKey() As String
            Get
                Return _StartKey
            End Get
            Set(ByVal value As String)
                _StartKey = value
            End Set
        End Property

        Property RelayKey() As String
            Get
                Return _RelayKey
            End Get
            Set(ByVal value As String)
                _RelayKey = value
            End Set
        End Property
        Property RelayActivate() As String
            Get
                Return _RelayActivate
            End Get
            Set(ByVal value As String)
                _RelayActivate = value
            End Set
        End Property
        Property RelayDeactivate() As String
            Get
                Return _RelayDeactivate
            End Get
            Set(ByVal value As String)
                _RelayDeactivate = value
            End Set
        End Property
        Property SwitchKey() As String
            Get
                Return _SwitchKey
            End Get
            Set(ByVal value As String)
                _SwitchKey = value
            End Set
        End Property
        Property SwitchActivate() As String
            Get
                Return _SwitchActivate
            End Get
            Set(ByVal value As String)
                _SwitchActivate = value
            End Set
        End Property
        Property SwitchDeactivate() As String
            Get
                Return _SwitchDeactivate
            End Get
            Set(ByVal value As String)
                _SwitchDeactivate = value
            End Set
        End Property
        Property FirstKeyTimeout() As Integer
            Get
                Return _FirstKeyTimeout
            End Get
            Set(ByVal value As Integer)
                _FirstKeyTimeout = value
            End Set
        End Property
        Property InterKeyTimeout() As Integer
            Get
                Return _InterKeyTimeout
            End Get
            Set(ByVal value As Integer)
                _InterKeyTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Convenience overload for callers that do not need to know whether StartKey changed. The
        ''' literal False is passed to a ByRef parameter, so VB hands over a temporary and the
        ''' change flag is thrown away.
        ''' </summary>
        Public Sub Validate(ByVal TrunkReqDialCode As Boolean)
            Validate(TrunkReqDialCode, False)
        End Sub
        ''' <summary>
        ''' Changes StartKey only when three things hold: the channel equals
        ''' VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL, the trunk does not require a dial
        ''' code, and the current key is not "#" or "*". In that case the key becomes "#". For
        ''' example, on the trunk channel with TrunkReqDialCode False, a StartKey of "" becomes "#"
        ''' and WasChanged comes back True. A StartKey of "*" is left alone. On any other channel,
        ''' or when TrunkReqDialCode is True, nothing changes. Set Channel and StartKey before
        ''' calling this.
        ''' </summary>
        Public Sub Validate(ByVal TrunkReqDialCode As Boolean, ByRef WasChanged As Boolean)
            Try
                ' Cleared first so that every path that makes no change, including the exception
                ' path before any assignment, reports False to the caller.
                WasChanged = False
                ' ValidTrunkStartKey is Shared and receives the instance's StartKey, so the same
                ' rule can also be applied to values not yet stored in an instance.
                If Me.Channel = VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL AndAlso TrunkReqDialCode = False AndAlso ValidTrunkStartKey(StartKey) = False Then
                    ' No start key
                    If Me.StartKey <> "#" Then
                        ' Set start key to # char
                        Me.StartKey = "#"    ' Change the value of the control
                        ' Set only after the assignment has succeeded, so True always means
                        ' StartKey now holds "#".
                        WasChanged = True
                    End If
                End If
            Catch ex As Exception
                ' Any exception is written to the trace listeners and swallowed. The caller gets
                ' no error, and WasChanged keeps whatever value it had reached.
                System.Diagnostics.Trace.WriteLine(ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Accepts only a start key that is exactly "#" or exactly "*". Longer strings such as "##"
        ''' or " #", empty strings and Nothing all return False.
        ''' </summary>
        Public Shared Function ValidTrunkStartKey(ByVal KeyValue As String) As Boolean
            If KeyValue = "#" Or KeyValue = "*" Then
                Return True
            End If
            Return False
        End Function
    End Class
    ''' <summary>
    ''' Settings for one extension under a MacNum and channel, plus a display string and a single
    ''' integer code for the announce/override flag pair.
    ''' </summary>
    Public Class dbSIPExtension
        Private _MacNum As String = ""
        Private _Channel As Integer = 0

        Private _ExtensionNum As Integer = 0
        Private _ExtensionID As String = ""

        ''' <summary>
        ''' StorePlay and PlayCount are independent of the AnnounceAll/OverrideAll pair used by
        ''' AnnounceValue; nothing in this class ties them together.
        ''' </summary>
        Private _StorePlay As Boolean = False
        Private _PlayCount As Integer = 0
        Private _AnnounceAll As Boolean = False
        Private _OverrideAll As Boolean = False

        ''' <summary>
        ''' Night ring settings are stored as given; the class does not relate NightRing to the
        ''' group, tone or offset values.
        ''' </summary>
        Private _NightRing As Boolean = False
        Private _NightRingGroup As String = ""
        Private _NightRingTone As Integer = 0
        Private _NightRingOffset As Integer = 0
        Private _PreAnnounce As Boolean = False
        Private _Description As String = ""
        Private _IdleTimeout As Integer = 0
        Private _CallTimer As Integer = 0
        Private _FwdBusy As String = ""
        Private _AskGroup As Boolean = False
        Private _MaxCalls As Integer = 0
        Private _CallPriority As Integer = 0

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property Channel() As Integer
            Get
                Return _Channel
            End Get
            Set(ByVal value As Integer)
                _Channel = value
            End Set
        End Property

        Property ExtensionNum() As Integer
            Get
                Return _ExtensionNum
            End Get
            Set(ByVal value As Integer)
                _ExtensionNum = value
            End Set
        End Property
        Property ExtensionID() As String
            Get
                Return _ExtensionID
            End Get
            Set(ByVal value As String)
                _ExtensionID = value
            End Set
        End Property

        Property StorePlay() As Boolean
            Get
                Return _StorePlay
            End Get
            Set(ByVal value As Boolean)
                _StorePlay = value
            End Set
        End Property
        Property PlayCount() As Integer
            Get
                Return _PlayCount
            End Get
            Set(ByVal value As Integer)
                _PlayCount = value
            End Set
        End Property
        Property AnnounceAll() As Boolean
            Get
                Return _AnnounceAll
            End Get
            Set(ByVal value As Boolean)
                _AnnounceAll = value
            End Set
        End Property
        Property OverrideAll() As Boolean
            Get
                Return _OverrideAll
            End Get
            Set(ByVal value As Boolean)
                _OverrideAll = value
            End Set
        End Property

        Property NightRing() As Boolean
            Get
                Return _NightRing
            End Get
            Set(ByVal value As Boolean)
                _NightRing = value
            End Set
        End Property
        Property NightRingGroup() As String
            Get
                Return _NightRingGroup
            End Get
            Set(ByVal value As String)
                _NightRingGroup = value
            End Set
        End Property
        Property NightRingTone() As Integer
            Get
                Return _NightRingTone
            End Get
            Set(ByVal value As Integer)
                _NightRingTone = value
            End Set
        End Property
        Property NightRingOffset() As Integer
            Get
                Return _NightRingOffset
            End Get
            Set(ByVal value As Integer)
                _NightRingOffset = value
            End Set
        End Property
        Property PreAnnounce() As Boolean
            Get
                Return _PreAnnounce
            End Get
            Set(ByVal value As Boolean)
                _PreAnnounce = value
            End Set
        End Property
        Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property
        Property IdleTimeout() As Integer
            Get
                Return _IdleTimeout
            End Get
            Set(ByVal value As Integer)
                _IdleTimeout = value
            End Set
        End Property
        Property CallTimer() As Integer
            Get
                Return _CallTimer
            End Get
            Set(ByVal value As Integer)
                _CallTimer = value
            End Set
        End Property
        Property FwdBusy() As String
            Get
                Return _FwdBusy
            End Get
            Set(ByVal value As String)
                _FwdBusy = value
            End Set
        End Property
        Property AskGroup() As Boolean
            Get
                Return _AskGroup
            End Get
            Set(ByVal value As Boolean)
                _AskGroup = value
            End Set
        End Property
        Property MaxCalls() As Integer
            Get
                Return _MaxCalls
            End Get
            Set(ByVal value As Integer)
                _MaxCalls = value
            End Set
        End Property
        Property CallPriority() As Integer
            Get
                Return _CallPriority
            End Get
            Set(ByVal value As Integer)
                _CallPriority = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the display text from ExtensionID, falling back to the word "Extension" when the
        ''' ID is empty, and appends " - " plus Description only when Description is non-empty. For
        ''' example, ID "" with Description "Lobby" gives "Extension - Lobby", and ID "12" with
        ''' Description "" gives "12".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim RetVar As String = ""
            Try
                ' Len returns 0 for Nothing as well as for "", so an unset ID also falls back to
                ' "Extension".
                If Len(_ExtensionID) = 0 Then
                    RetVar = "Extension"
                Else
                    RetVar = _ExtensionID
                End If
                If Len(_Description) > 0 Then RetVar &= " - " & _Description
                Return RetVar
            Catch ex As Exception
                ' On any exception the result is the bare fallback word, without the description.
                Return "Extension"
            End Try
        End Function

        ''' <summary>
        ''' Default form of the code, which assumes announcing is allowed, so only the two flags
        ''' decide the result.
        ''' </summary>
        Public ReadOnly Property AnnounceValue() As Integer
            Get
                Return AnnounceValue(True)
            End Get
        End Property
        ''' <summary>
        ''' Packs the two flags into one code. The result is 0 when IsAllowed is False or
        ''' AnnounceAll is False, 2 when AnnounceAll and OverrideAll are both True, and 1 when only
        ''' AnnounceAll is True. OverrideAll on its own still gives 0. For example, AnnounceAll True
        ''' and OverrideAll False with IsAllowed True gives 1; the same flags with IsAllowed False
        ''' give 0.
        ''' </summary>
        ReadOnly Property AnnounceValue(ByVal IsAllowed As Boolean) As Integer
            Get
                Dim RetVar As Integer = 0
                If IsAllowed AndAlso _AnnounceAll Then
                    If _OverrideAll Then
                        RetVar = 2
                    Else
                        RetVar = 1
                    End If
                End If
                Return RetVar
            End Get
        End Property
        ''' <summary>
        ''' Inverse of AnnounceValue. Codes 1 and 2 set the flags, and every other value, such as 0,
        ''' 3 or -1, clears both. Because of this, a round trip through AnnounceValue turns
        ''' OverrideAll True with AnnounceAll False into both False.
        ''' </summary>
        Public Sub SetAnnounceValue(ByVal value As Integer)
            Select Case value
                Case 1   ' Store only
                    _AnnounceAll = True
                    _OverrideAll = False
                Case 2   ' Store and play
                    _AnnounceAll = True
                    _OverrideAll = True
                Case Else
                    _AnnounceAll = False
                    _OverrideAll = False
            End Select
        End Sub


    End Class
    ''' <summary>
    ''' Holds a DialCode and Destination string pair under a MacNum. Neither string is checked or
    ''' formatted.
    ''' </summary>
    Public Class dbSIPIntercom
        Private _MacNum As String = ""
        Private _DialCode As String = ""
        Private _Destination As String = ""

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal value As String)
                _DialCode = value
            End Set
        End Property
        Property Destination() As String
            Get
                Return _Destination
            End Get
            Set(ByVal value As String)
                _Destination = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One server entry, identified by ServerID, for a MacNum and channel. It can be copied through
    ''' either the typed Clone or ICloneable.
    ''' </summary>
    Public Class dbSIPServer
        Implements ICloneable
        Private _MacNum As String = ""
        Private _Channel As Integer = 0

        Private _ServerID As Integer = 0
        Private _ServerAddress As String = ""
        Private _ServerPort As Integer = 0
        ''' <summary>
        ''' The plain and TLS ports are kept separately. Neither is range-checked, and both default
        ''' to 0.
        ''' </summary>
        Private _ServerPortTLS As Integer = 0
        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property Channel() As Integer
            Get
                Return _Channel
            End Get
            Set(ByVal value As Integer)
                _Channel = value
            End Set
        End Property

        Property ServerID() As Integer
            Get
                Return _ServerID
            End Get
            Set(ByVal value As Integer)
                _ServerID = value
            End Set
        End Property
        Property ServerAddress() As String
            Get
                Return _ServerAddress
            End Get
            Set(ByVal value As String)
                _ServerAddress = value
            End Set
        End Property
        Property ServerPort() As Integer
            Get
                Return _ServerPort
            End Get
            Set(ByVal value As Integer)
                _ServerPort = value
            End Set
        End Property
        Property ServerPortTLS() As Integer
            Get
                Return _ServerPortTLS
            End Get
            Set(ByVal value As Integer)
                _ServerPortTLS = value
            End Set
        End Property

        ''' <summary>
        ''' Private interface implementation that forwards to the typed Clone, so a copy made
        ''' through ICloneable is the same kind of copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function
        ''' <summary>
        ''' MemberwiseClone copies the fields one by one. Every field here is a String or an
        ''' Integer, and strings cannot be modified in place, so editing the copy's properties never
        ''' changes the original.
        ''' </summary>
        Public Shadows Function Clone() As dbSIPServer
            Return DirectCast(MemberwiseClone(), dbSIPServer)
        End Function
    End Class
#End Region

#Region " New Files "
    ''' <summary>
    ''' SNMP settings for one MacNum. SnmpEnabled starts False and SnmpPort starts 0, so a fresh
    ''' instance describes a disabled agent with no port until both are assigned.
    ''' </summary>
    Public Class dbSNMP
        Private _MacNum As String = ""
        Private _SnmpEnabled As Boolean = False
        Private _SnmpPort As Integer = 0
        Private _SnmpCommunity As String = ""
        Private _SysLocation As String = ""
        Private _SysContact As String = ""

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property SnmpEnabled() As Boolean
            Get
                Return _SnmpEnabled
            End Get
            Set(ByVal value As Boolean)
                _SnmpEnabled = value
            End Set
        End Property
        Property SnmpPort() As Integer
            Get
                Return _SnmpPort
            End Get
            Set(ByVal value As Integer)
                _SnmpPort = value
            End Set
        End Property
        Property SnmpCommunity() As String
            Get
                Return _SnmpCommunity
            End Get
            Set(ByVal value As String)
                _SnmpCommunity = value
            End Set
        End Property
        Property SysLocation() As String
            Get
                Return _SysLocation
            End Get
            Set(ByVal value As String)
                _SysLocation = value
            End Set
        End Property
        Property SysContact() As String
            Get
                Return _SysContact
            End Get
            Set(ByVal value As String)
                _SysContact = value
            End Set
        End Property
    End Class
#End Region

#Region " Dynamic Discovery "
    ''' <summary>
    ''' One cached entry linking a DialCode to an address, channel and DevType under a MacNum.
    ''' IPAddr is kept as raw text and is never parsed or checked.
    ''' </summary>
    Public Class dbStaticCache
        Private _MacNum As String = ""
        Private _DialCode As String = ""
        Private _IPAddr As String = ""
        Private _Channel As Integer = 0
        Private _DevType As Integer = 0

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal value As String)
                _DialCode = value
            End Set
        End Property
        Property IPAddr() As String
            Get
                Return _IPAddr
            End Get
            Set(ByVal value As String)
                _IPAddr = value
            End Set
        End Property
        Property Channel() As Integer
            Get
                Return _Channel
            End Get
            Set(ByVal value As Integer)
                _Channel = value
            End Set
        End Property
        Property DevType() As Integer
            Get
                Return _DevType
            End Get
            Set(ByVal value As Integer)
                _DevType = value
            End Set
        End Property
    End Class
#End Region

#Region " Strobe "
    ''' <summary>
    ''' Strobe settings for one MacNum. The group, priority and flags are stored as given, with no
    ''' checks between them.
    ''' </summary>
    Public Class dbStrobe
        Private _MacNum As String = ""
        Private _SyncMaster As Boolean = False
        Private _StrobeGroup As String = ""
        Private _SendAudio As Boolean = False
        Private _StrobePriority As Integer = 0

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property SyncMaster() As Boolean
            Get
                Return _SyncMaster
            End Get
            Set(ByVal value As Boolean)
                _SyncMaster = value
            End Set
        End Property
        Property StrobeGroup() As String
            Get
                Return _StrobeGroup
            End Get
            Set(ByVal value As String)
                _StrobeGroup = value
            End Set
        End Property
        Property SendAudio() As Boolean
            Get
                Return _SendAudio
            End Get
            Set(ByVal value As Boolean)
                _SendAudio = value
            End Set
        End Property
        Property StrobePriority() As Integer
            Get
                Return _StrobePriority
            End Get
            Set(ByVal value As Integer)
                _StrobePriority = value
            End Set
        End Property
    End Class
#End Region

#Region " Synchronized Apps "
    ''' <summary>
    ''' Top-level settings for one MacNum, copyable in the same way as dbSIPServer.
    ''' </summary>
    Public Class dbSynAppsMain
        Implements ICloneable
        Private _MacNum As String = ""
        Private _SynAppsEnabled As Boolean = False
        Private _StaticServers As Boolean = False
        Private _SynAppsPort As Integer = 0

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property SynAppsEnabled() As Boolean
            Get
                Return _SynAppsEnabled
            End Get
            Set(ByVal value As Boolean)
                _SynAppsEnabled = value
            End Set
        End Property
        Property StaticServers() As Boolean
            Get
                Return _StaticServers
            End Get
            Set(ByVal value As Boolean)
                _StaticServers = value
            End Set
        End Property
        Property SynAppsPort() As Integer
            Get
                Return _SynAppsPort
            End Get
            Set(ByVal value As Integer)
                _SynAppsPort = value
            End Set
        End Property

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function
        ''' <summary>
        ''' This is a shallow copy, but the fields are only a String, Booleans and an Integer, so
        ''' the copy and the original can be changed independently.
        ''' </summary>
        Public Shadows Function Clone() As dbSynAppsMain
            Return DirectCast(MemberwiseClone(), dbSynAppsMain)
        End Function
    End Class
    ''' <summary>
    ''' A server entry identified by ServerID. Unlike dbSIPServer it has no channel, no ports and no
    ''' Clone, so callers that need a copy must build a new instance.
    ''' </summary>
    Public Class dbSynAppsServer
        Private _MacNum As String = ""
        Private _ServerID As Integer = 0
        Private _ServerAddress As String = ""

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property ServerID() As Integer
            Get
                Return _ServerID
            End Get
            Set(ByVal value As Integer)
                _ServerID = value
            End Set
        End Property
        Property ServerAddress() As String
            Get
                Return _ServerAddress
            End Get
            Set(ByVal value As String)
                _ServerAddress = value
            End Set
        End Property
    End Class
#End Region

#Region " Syslog "
    ''' <summary>
    ''' Log output settings for one MacNum. The three control flags are separate, so any combination
    ''' can be on at once, and the IP strings, port and TTL are stored unchecked.
    ''' </summary>
    Public Class dbSyslog
        Private _MacNum As String = ""
        Private _TerminalCtl As Boolean = False
        Private _UnicastCtl As Boolean = False
        Private _MulticastCtl As Boolean = False
        Private _UnicastIP As String = ""
        Private _MulticastIP As String = ""
        Private _MulticastPort As Integer = 0
        Private _TTL As Integer = 0

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property TerminalCtl() As Boolean
            Get
                Return _TerminalCtl
            End Get
            Set(ByVal value As Boolean)
                _TerminalCtl = value
            End Set
        End Property
        Property UnicastCtl() As Boolean
            Get
                Return _UnicastCtl
            End Get
            Set(ByVal value As Boolean)
                _UnicastCtl = value
            End Set
        End Property
        Property MulticastCtl() As Boolean
            Get
                Return _MulticastCtl
            End Get
            Set(ByVal value As Boolean)
                _MulticastCtl = value
            End Set
        End Property
        Property UnicastIP() As String
            Get
                Return _UnicastIP
            End Get
            Set(ByVal value As String)
                _UnicastIP = value
            End Set
        End Property
        Property MulticastIP() As String
            Get
                Return _MulticastIP
            End Get
            Set(ByVal value As String)
                _MulticastIP = value
            End Set
        End Property
        Property MulticastPort() As Integer
            Get
                Return _MulticastPort
            End Get
            Set(ByVal value As Integer)
                _MulticastPort = value
            End Set
        End Property
        Property TTL() As Integer
            Get
                Return _TTL
            End Get
            Set(ByVal value As Integer)
                _TTL = value
            End Set
        End Property
    End Class
#End Region

#Region " Threat Group "
    ''' <summary>
    ''' One indexed GroupID entry under a MacNum. ItemIndex defaults to 0, and nothing here stops
    ''' two entries from sharing the same index.
    ''' </summary>
    Public Class dbThreatGroup
        Private _MacNum As String = ""
        Private _ItemIndex As Integer = 0
        Private _GroupID As String = ""

        Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Property ItemIndex() As Integer
            Get
                Return _ItemIndex
            End Get
            Set(ByVal value As Integer)
                _ItemIndex = value
            End Set
        End Property
        Property GroupID() As String
            Get
                Return _GroupID
            End Get
            Set(ByVal value As String)
                _GroupID = value
            End Set
        End Property
    End Class
#End Region

End Namespace
