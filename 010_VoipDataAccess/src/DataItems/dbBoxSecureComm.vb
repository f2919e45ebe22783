' Holds the secure-communication flags for one device, keyed by MacNum, mirroring two dbBox
' properties.
Namespace DataItems
Public Class dbBoxSecureComm
    Public Property MacNum As String = ""
    Public Property UseSecure As Boolean = False
    Public Property AskedUnsecure As Boolean = False
End Class 'dbBoxSecureComm
End Namespace
