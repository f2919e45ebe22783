Namespace VoipComm
''' <summary>
''' Pairs an address string with a network port; both start as empty text and zero.
''' </summary>
Friend Class SocketAddress
    Property MultiAddress As String = ""
    Property NetworkPort As Integer = 0
End Class
End Namespace
