' Stores four strings, MacNum, IPAddr, BeaconString and RecoveryFile, each starting empty.
Namespace DataItems
Public Class dbRecoveryData

    Public Property MacNum As String = ""
    Public Property IPAddr As String = ""
    Public Property BeaconString As String = ""
    Public Property RecoveryFile As String = ""

End Class
End Namespace
