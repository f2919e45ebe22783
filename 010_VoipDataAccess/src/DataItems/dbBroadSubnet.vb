' Links a device MacNum to a broadcast address and a sequence number, both stored as strings.
Namespace DataItems
Public Class dbBroadSubnet
    Public Property MacNum As String = ""
    Public Property BroadAddr As String = ""
    Public Property SeqNum As String = ""
End Class
End Namespace
