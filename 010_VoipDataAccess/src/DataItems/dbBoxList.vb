' Holds a device-list row that keeps a MacNum and a separate ItemMac, along with name, type,
' channel count, major and minor software version, and IP.
Namespace DataItems
Public Class dbBoxList
    Public Property MacNum As String = ""
    Public Property ItemMac As String = ""
    Public Property BoxName As String = ""
    Public Property DevType As Integer = 0
    Public Property Channels As Integer = 0
    Public Property SoftwareMajor As Integer = 0
    Public Property SoftwareMinor As Integer = 0
    Public Property IPAddr As String = ""
End Class
End Namespace
