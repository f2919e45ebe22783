' Plain data record keyed by MacNum and Channel with base and proxy addresses; strings start
' empty, integers zero.
Namespace DataItems
Public Class dbSIPAddressList
    Property MacNum As String = ""
    Property ItemMac As String = ""
    Property ItemType As Integer = 0
    Property Channel As Integer = 0
    Property BaseAddress As String = ""
    Property ProxyAddress As String = ""
    Property Description As String = ""
End Class
End Namespace
