Namespace VoipComm
''' <summary>
''' What one discovery message tells about a device or a tool: a scan reply, a device beacon or a
''' tool beacon. DiscoveryHelper fills it from the message fields and turns it into a dbBox.
''' </summary>
Friend Class DiscoveryInfo
    Implements ICloneable

    Private m_DiscType As CommEnums.DiscoveryTypes = CommEnums.DiscoveryTypes.Unknown

    Public Sub New(ByVal DiscType As CommEnums.DiscoveryTypes)
        m_DiscType = DiscType
    End Sub

    Public ReadOnly Property DiscType As CommEnums.DiscoveryTypes
        Get
            Return m_DiscType
        End Get
    End Property

    Public Property CommType As CommEnums.BeaconCommTypes = CommEnums.BeaconCommTypes.Broadcast

    Public Property MacNum As String = ""
    Public Property BoxName As String = ""
    Public Property DevType As Integer = 0
    ''' <summary>
    ''' -1 until a message gives a type; BuildBoxFromInfo then falls back to DevType.
    ''' </summary>
    Public Property OrigType As Integer = -1
    Public Property IPAddr As String = ""
    Public Property NetMask As String = ""
    Public Property Gateway As String = ""
    Public Property SetupPort As Integer = 0
    Public Property SetupMcast As String = ""
    Public Property Channels As Integer = 0

    Public Property RevString As String = ""
    Public Property SoftwareMajor As Integer = 0
    Public Property SoftwareMinor As Integer = 0
    Public Property SoftwareBuild As Integer = 0
    Public Property ToolVersMajor As Integer = 0
    Public Property ToolVersMinor As Integer = 0

    Public Property PlatformRev As String = ""
    Public Property PlatformTag As String = ""
    Public Property DebugIP As String = ""
    Public Property OneWayFlag As Boolean = False
    Public Property EncryptGroup As String = ""

    ''' <summary>
    ''' Devices are keyed by MAC, tools (which have no MAC) by their host name.
    ''' </summary>
    Public ReadOnly Property ItemKey As String
        Get
            If m_DiscType = CommEnums.DiscoveryTypes.ToolBeacon Then
                Return BoxName
            Else
                Return MacNum
            End If
        End Get
    End Property

    ''' <summary>
    ''' The name to list; a device without a name is listed by its MAC.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            If String.IsNullOrWhiteSpace(BoxName) AndAlso m_DiscType <> CommEnums.DiscoveryTypes.ToolBeacon Then
                Return MacNum
            Else
                Return BoxName
            End If
        End Get
    End Property

    Public Function GetVersion() As System.Version
        Return VoipDeviceInfo.VersFuncs.BuildVersion(SoftwareMajor, SoftwareMinor, SoftwareBuild)
    End Function

    Public Function GetToolVersion() As System.Version
        Return VoipDeviceInfo.VersFuncs.BuildVersion(ToolVersMajor, ToolVersMinor, 0)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Every field is a string, number, Boolean or enum, so a member copy shares nothing.
    ''' </summary>
    Public Function Clone() As DiscoveryInfo
        Return CType(Me.MemberwiseClone, DiscoveryInfo)
    End Function

End Class
End Namespace
