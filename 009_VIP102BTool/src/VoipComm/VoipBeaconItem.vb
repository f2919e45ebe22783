' Holds the fields of one beacon message describing a device or tool on the network, starting as a
' broadcast device message with empty strings and zero numbers. ItemKey chooses which field
' identifies the item according to its message type. Clone gives callers a separate copy to keep
' or change.
Imports VoipDataAccess
Imports VoipShell

Namespace VoipComm

    Friend Class VoipBeaconItem
        Implements ICloneable

        Public Property CommType As CommEnums.BeaconCommTypes = CommEnums.BeaconCommTypes.Broadcast
        Public Property MsgType As CommEnums.BeaconMsgTypes = CommEnums.BeaconMsgTypes.VIPDevice

        Public Property MacNum As String = ""
        Public Property BoxName As String = ""
        Public Property DevType As Integer = 0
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

        ''' <summary>
        ''' Device messages are keyed by MAC number and tool messages by box name; any other message
        ''' type yields an empty key, so such items all share one key.
        ''' </summary>
        Public ReadOnly Property ItemKey As String
            Get
                Select Case MsgType
                    Case CommEnums.BeaconMsgTypes.VIPDevice : Return _MacNum
                    Case CommEnums.BeaconMsgTypes.VIPTool : Return _BoxName
                    Case Else : Return ""
                End Select
            End Get
        End Property

        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy, but every property is a string, number, boolean or
        ''' enum, so changing a property on the copy leaves the original untouched.
        ''' </summary>
        Public Function Clone() As VoipBeaconItem
            Return CType(Me.MemberwiseClone, VoipBeaconItem)
        End Function

    End Class

End Namespace
