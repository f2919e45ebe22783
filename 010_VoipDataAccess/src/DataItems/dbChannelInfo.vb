' Holds a flattened view of one channel together with its parent device's identity, type, channel
' count, software version parts and static IP. GetVersion joins the three software numbers into a
' Version.
Namespace DataItems
    Public Class dbChannelInfo
        Public Property MacNum As String = ""
        Public Property BoxName As String = ""
        Public Property DevType As Integer = 0
        Public Property NumChannels As Integer = 0
        Public Property SoftwareMajor As Integer = 0
        Public Property SoftwareMinor As Integer = 0
        Public Property SoftwareBuild As Integer = 0
        Public Property Channel As Integer = 0
        Public Property DialCode As String = ""
        Public Property Description As String = ""
        Public Property CIDName As String = ""
        Public Property CIDNumber As String = ""
        Public Property StaticIP As String = ""
        Public Function GetVersion() As Version
            ' Passes the backing fields to BuildVersion in major, minor, build order.
            Return VoipDeviceInfo.VersFuncs.BuildVersion(_SoftwareMajor, _SoftwareMinor, _SoftwareBuild)
        End Function
    End Class
End Namespace
