' Holds one device's network settings: MAC number, DHCP flags and addresses, syslog target,
' multicast groups and ports for several traffic roles, DNS and time servers, debug and
' default-address values, and HTTPS flags. Beyond plain properties it offers a shallow Clone and
' two checks that the configured multicast groups and ports do not repeat. It also offers a
' mapping between NetPortTypes roles and group/port pairs: GetAddress and GetPort go from role to
' value, and GetNetPortType goes from a pair back to a role. The setup group is shared by the
' SetupPort, SecSetupPort and RouterPort roles, and the debug group by DebugPort and DebugSecPort.
' Each helper catches exceptions, writes them to Trace and returns a fallback (Nothing, False, ""
' or 0) instead of throwing.
Option Strict On
Option Explicit On

Imports VoipDeviceInfo.DeviceEnums

Namespace DataItems
Public Class dbNetwork
    Implements ICloneable

    Private _MacNum As String = ""

    ''' <summary>
    ''' The three DHCP flags and the FileIP/EditIP pair are stored independently. No member of this
    ''' class copies one into another or compares them.
    ''' </summary>
    Private _OrigDHCP As Boolean = False

    Private _FileDHCP As Boolean = False

    Private _EditDHCP As Boolean = False

    Private _FileIP As String = ""
    Private _EditIP As String = ""
    Private _NetMask As String = ""
    Private _Gateway As String = ""
    Private _SysLogD As Boolean = False
    Private _SysLogDIP As String = ""
    Private _SysLogDPort As Integer = 0
    ''' <summary>
    ''' Transport is kept as a raw Integer and never checked against any set of allowed values here.
    ''' </summary>
    Private _SyslogDTransport As Integer = 0

    ''' <summary>
    ''' Group and port fields for the traffic roles. AllMulticastUnique and AllPortsUnique read
    ''' them, and GetAddress, GetPort and GetNetPortType map them. An empty group or a port of 0
    ''' counts as "not set" in the uniqueness checks.
    ''' </summary>
    Private _V1CtlPort As Integer = 0
    Private _V1Mcast As String = ""
    Private _V2CtlPort As Integer = 0
    Private _V2CtlMcast As String = ""
    Private _V2AudioPort As Integer = 0
    Private _V2AudioMcast As String = ""
    Private _SetupPort As Integer = 0
    Private _SecSetupPort As Integer = 0
    Private _RouterPort As Integer = 0
    Private _SetupMcast As String = ""
    Private _DNS1 As String = ""
    Private _DNS2 As String = ""
    Private _TimeServer As String = ""
    ''' <summary>
    ''' The only flag in this class that starts out True.
    ''' </summary>
    Private _Beacon As Boolean = True

    Private _TOSBits As Integer = 0
    Private _StunServer As String = ""

    Private _DebugMcast As String = ""
    Private _DebugPort As Integer = 0
    ''' <summary>
    ''' Second debug port. It shares DebugMcast with DebugPort in the role mapping and takes part in
    ''' the port uniqueness check.
    ''' </summary>
    Private _DebugSecPort As Integer = 0

    Private _SIPExternIP As String = ""

    ''' <summary>
    ''' DHCP timeout and fallback IP/mask/gateway are stored as given. No format or range check is
    ''' applied to the address strings.
    ''' </summary>
    Private _DHCPTimeout As Integer = 0
    Private _DefaultIP As String = ""
    Private _DefaultNM As String = ""
    Private _DefaultGW As String = ""

    Private _LLMNR As Boolean = False
    Private _NtpOrder As Integer = 0
    Private _HttpsDefault As Boolean = False
    Private _HttpsFlag As Boolean = False
    Private _HttpsOnly As Boolean = False

    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property
    Public Property OrigDHCP() As Boolean
        Get
            Return _OrigDHCP
        End Get
        Set(ByVal value As Boolean)
            _OrigDHCP = value
        End Set
    End Property
    Public Property FileDHCP() As Boolean
        Get
            Return _FileDHCP
        End Get
        Set(ByVal value As Boolean)
            _FileDHCP = value
        End Set
    End Property
    Public Property EditDHCP() As Boolean
        Get
            Return _EditDHCP
        End Get
        Set(ByVal value As Boolean)
            _EditDHCP = value
        End Set
    End Property
    Public Property FileIP() As String
        Get
            Return _FileIP
        End Get
        Set(ByVal value As String)
            _FileIP = value
        End Set
    End Property
    Public Property EditIP() As String
        Get
            Return _EditIP
        End Get
        Set(ByVal value As String)
            _EditIP = value
        End Set
    End Property
    Public Property NetMask() As String
        Get
            Return _NetMask
        End Get
        Set(ByVal value As String)
            _NetMask = value
        End Set
    End Property

    Public Property Gateway() As String
        Get
            Return _Gateway
        End Get
        Set(ByVal value As String)
            _Gateway = value
        End Set
    End Property
    Public Property SysLogD() As Boolean
        Get
            Return _SysLogD
        End Get
        Set(ByVal value As Boolean)
            _SysLogD = value
        End Set
    End Property
    Public Property SysLogDIP() As String
        Get
            Return _SysLogDIP
        End Get
        Set(ByVal value As String)
            _SysLogDIP = value
        End Set
    End Property
    Public Property SysLogDPort() As Integer
        Get
            Return _SysLogDPort
        End Get
        Set(ByVal value As Integer)
            _SysLogDPort = value
        End Set
    End Property
    Public Property SyslogDTransport() As Integer
        Get
            Return _SyslogDTransport
        End Get
        Set(ByVal value As Integer)
            _SyslogDTransport = value
        End Set
    End Property
    Public Property V1CtlPort() As Integer
        Get
            Return _V1CtlPort
        End Get
        Set(ByVal value As Integer)
            _V1CtlPort = value
        End Set
    End Property
    Public Property V1Mcast() As String
        Get
            Return _V1Mcast
        End Get
        Set(ByVal value As String)
            _V1Mcast = value
        End Set
    End Property
    Public Property V2CtlPort() As Integer
        Get
            Return _V2CtlPort
        End Get
        Set(ByVal value As Integer)
            _V2CtlPort = value
        End Set
    End Property
    Public Property V2CtlMcast() As String
        Get
            Return _V2CtlMcast
        End Get
        Set(ByVal value As String)
            _V2CtlMcast = value
        End Set
    End Property
    Public Property V2AudioPort() As Integer
        Get
            Return _V2AudioPort
        End Get
        Set(ByVal value As Integer)
            _V2AudioPort = value
        End Set
    End Property
    Public Property V2AudioMcast() As String
        Get
            Return _V2AudioMcast
        End Get
        Set(ByVal value As String)
            _V2AudioMcast = value
        End Set
    End Property
    Public Property SetupPort() As Integer
        Get
            Return _SetupPort
        End Get
        Set(ByVal value As Integer)
            _SetupPort = value
        End Set
    End Property
    Public Property SecSetupPort() As Integer
        Get
            Return _SecSetupPort
        End Get
        Set(ByVal value As Integer)
            _SecSetupPort = value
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
    Public Property SetupMcast() As String
        Get
            Return _SetupMcast
        End Get
        Set(ByVal value As String)
            _SetupMcast = value
        End Set
    End Property
    Public Property DNS1() As String
        Get
            Return _DNS1
        End Get
        Set(ByVal value As String)
            _DNS1 = value
        End Set
    End Property
    Public Property DNS2() As String
        Get
            Return _DNS2
        End Get
        Set(ByVal value As String)
            _DNS2 = value
        End Set
    End Property
    Public Property TimeServer() As String
        Get
            Return _TimeServer
        End Get
        Set(ByVal value As String)
            _TimeServer = value
        End Set
    End Property
    Public Property Beacon() As Boolean
        Get
            Return _Beacon
        End Get
        Set(ByVal value As Boolean)
            _Beacon = value
        End Set
    End Property
    Public Property TOSBits() As Integer
        Get
            Return _TOSBits
        End Get
        Set(ByVal value As Integer)
            _TOSBits = value
        End Set
    End Property
    Public Property StunServer() As String
        Get
            Return _StunServer
        End Get
        Set(ByVal value As String)
            _StunServer = value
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

    Public Property DebugSecPort() As Integer
        Get
            Return _DebugSecPort
        End Get
        Set(ByVal value As Integer)
            _DebugSecPort = value
        End Set
    End Property

    Public Property SIPExternIP() As String
        Get
            Return _SIPExternIP
        End Get
        Set(ByVal value As String)
            _SIPExternIP = value
        End Set
    End Property

    Public Property DHCPTimeout() As Integer
        Get
            Return _DHCPTimeout
        End Get
        Set(ByVal value As Integer)
            _DHCPTimeout = value
        End Set
    End Property
    Public Property DefaultIP() As String
        Get
            Return _DefaultIP
        End Get
        Set(ByVal value As String)
            _DefaultIP = value
        End Set
    End Property
    Public Property DefaultNM() As String
        Get
            Return _DefaultNM
        End Get
        Set(ByVal value As String)
            _DefaultNM = value
        End Set
    End Property
    Public Property DefaultGW() As String
        Get
            Return _DefaultGW
        End Get
        Set(ByVal value As String)
            _DefaultGW = value
        End Set
    End Property
    Public Property LLMNR() As Boolean
        Get
            Return _LLMNR
        End Get
        Set(ByVal value As Boolean)
            _LLMNR = value
        End Set
    End Property
    Public Property NtpOrder() As Integer
        Get
            Return _NtpOrder
        End Get
        Set(ByVal value As Integer)
            _NtpOrder = value
        End Set
    End Property

    Public Property HttpsDefault() As Boolean
        Get
            Return _HttpsDefault
        End Get
        Set(value As Boolean)
            _HttpsDefault = value
        End Set
    End Property

    Public Property HttpsFlag() As Boolean
        Get
            Return _HttpsFlag
        End Get
        Set(value As Boolean)
            _HttpsFlag = value
        End Set
    End Property

    Public Property HttpsOnly() As Boolean
        Get
            Return _HttpsOnly
        End Get
        Set(value As Boolean)
            _HttpsOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Explicit ICloneable implementation that forwards to the typed Clone, so callers going
    ''' through the interface get the same copy, typed as Object.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' MemberwiseClone copies every field. Since all fields are String, Integer or Boolean, and
    ''' strings are immutable, a later setter call on either copy does not change the other. Returns
    ''' Nothing after tracing if the copy throws, so callers must check the result.
    ''' </summary>
    Function Clone() As dbNetwork
        Try
            Return DirectCast(MemberwiseClone(), dbNetwork)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Nothing
        End Try
    End Function

    Function AllMulticastUnique() As Boolean
        Try
            Dim i As Integer
            Dim returnVal As Boolean = True
            Dim mcast As String
            Dim mList As New List(Of String)

            ' The loop index picks one field per pass. Adding a group field means adding a Case
            ' and raising the upper bound together.
            For i = 1 To 5
                mcast = ""
                Select Case i
                    Case 1
                        mcast = _V1Mcast
                    Case 2
                        mcast = _V2CtlMcast
                    Case 3
                        mcast = _V2AudioMcast
                    Case 4
                        mcast = _SetupMcast
                    Case 5
                        mcast = _DebugMcast
                End Select

                ' Len returns 0 for Nothing as well as "", so an unset group is skipped rather
                ' than counted as a duplicate of another unset group.
                If (Len(mcast) > 0) Then
                    If (mList.Contains(mcast)) Then
                        returnVal = False
                        Exit For
                    Else
                        mList.Add(mcast)
                    End If
                End If
            Next i
            Return returnVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try
        ' Reached only after an exception, which the caller sees as "not unique".
        Return False
    End Function

    ''' <summary>
    ''' Checks all eight port fields against each other, whichever group they belong to, and returns
    ''' False at the first repeat. Example: SetupPort 5000 and DebugPort 5000 gives False even
    ''' though they sit on different groups. V1CtlPort 0 and V2CtlPort 0 are both skipped, so they
    ''' do not clash.
    ''' </summary>
    Function AllPortsUnique() As Boolean
        Try
            Dim i As Integer
            Dim returnVal As Boolean = True
            Dim port As Integer
            Dim pList As New List(Of Integer)

            For i = 1 To 8
                port = 0
                Select Case i
                    Case 1
                        port = _V1CtlPort
                    Case 2
                        port = _V2CtlPort
                    Case 3
                        port = _V2AudioPort
                    Case 4
                        port = _SetupPort
                    Case 5
                        port = _SecSetupPort
                    Case 6
                        port = _RouterPort
                    Case 7
                        port = _DebugPort
                    Case 8
                        port = _DebugSecPort
                End Select

                ' Using "> 0" means negative ports are skipped along with 0 instead of being
                ' compared.
                If (port > 0) Then
                    If (pList.Contains(port)) Then
                        returnVal = False
                        Exit For
                    Else
                        pList.Add(port)
                    End If
                End If
            Next i
            Return returnVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try
        ' Reached only after an exception, which the caller sees as "ports not unique".
        Return False
    End Function

    ''' <summary>
    ''' Role-to-group lookup. The three setup-side roles all return SetupMcast, and the two debug
    ''' roles both return DebugMcast. Unknown or any role not listed returns "". Example: RouterPort
    ''' gives the same string as SetupPort.
    ''' </summary>
    Function GetAddress(ByVal AddrType As NetPortTypes) As String
        Try
            Dim retval As String = ""

            Select Case (AddrType)
                Case (NetPortTypes.V1CtlPort)
                    retval = _V1Mcast
                Case (NetPortTypes.V2CtlPort)
                    retval = _V2CtlMcast
                Case (NetPortTypes.V2AudioPort)
                    retval = _V2AudioMcast
                Case (NetPortTypes.SetupPort), (NetPortTypes.SecSetupPort), (NetPortTypes.RouterPort)
                    retval = _SetupMcast
                Case (NetPortTypes.DebugPort), (NetPortTypes.DebugSecPort)
                    retval = _DebugMcast
            End Select
            Return retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Reverse lookup from a group address and port to the role they belong to. Roles are tried in
    ''' a fixed order and the first match wins. If SetupPort equals SecSetupPort, for example, the
    ''' result is always Setup. With no match, or on an exception, Unknown is
    ''' returned. A role whose group is empty and whose port is 0 matches a query for "" and 0.
    ''' </summary>
    Function GetNetPortType(ByVal Addr As String, ByVal Port As Integer) As NetPortTypes
        Try
            Dim retval As NetPortTypes = NetPortTypes.Unknown

            ' VB's = on strings treats Nothing as "", so a Nothing Addr matches a role whose group
            ' is empty. And evaluates both comparisons, and each branch needs both the group and
            ' the port to match.
            If (Addr = _V1Mcast) And (Port = _V1CtlPort) Then
                retval = NetPortTypes.V1CtlPort
            ElseIf (Addr = _V2CtlMcast) And (Port = _V2CtlPort) Then
                retval = NetPortTypes.V2CtlPort
            ElseIf (Addr = _V2AudioMcast) And (Port = _V2AudioPort) Then
                retval = NetPortTypes.V2AudioPort
            ElseIf (Addr = _SetupMcast) And (Port = _SetupPort) Then
                retval = NetPortTypes.SetupPort
            ElseIf (Addr = _SetupMcast) And (Port = _SecSetupPort) Then
                retval = NetPortTypes.SecSetupPort
            ElseIf (Addr = _SetupMcast) And (Port = _RouterPort) Then
                retval = NetPortTypes.RouterPort
            ElseIf (Addr = _DebugMcast) And (Port = _DebugPort) Then
                retval = NetPortTypes.DebugPort
            ElseIf (Addr = _DebugMcast) And (Port = _DebugSecPort) Then
                retval = NetPortTypes.DebugSecPort
            End If

            Return retval

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try

        Return NetPortTypes.Unknown
    End Function
    Function GetPort(ByVal AddrType As NetPortTypes) As Integer

        Try

            Dim retval As Integer = 0

            Select Case (AddrType)
                Case (NetPortTypes.V1CtlPort)
                    retval = _V1CtlPort
                Case (NetPortTypes.V2CtlPort)
                    retval = _V2CtlPort
                Case (NetPortTypes.V2AudioPort)
                    retval = _V2AudioPort
                Case (NetPortTypes.SetupPort)
                    retval = _SetupPort
                Case (NetPortTypes.SecSetupPort)
                    retval = _SecSetupPort
                Case (NetPortTypes.RouterPort)
                    retval = _RouterPort
                Case (NetPortTypes.DebugPort)
                    retval = _DebugPort
                Case (NetPortTypes.DebugSecPort)
                    retval = _DebugSecPort
            End Select
            Return retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try

        ' Reached only after an exception, returning the same 0 that an unmatched role gets.
        Return 0
    End Function
End Class
End Namespace
