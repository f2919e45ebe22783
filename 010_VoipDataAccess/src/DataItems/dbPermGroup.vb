' Holds the same SecureID and DialAllowed pair as dbPermChannel, attached to a GroupID instead of
' MacNum and Channel.
Namespace DataItems
Public Class dbPermGroup

    Public Property GroupID As String = ""
    Public Property SecureID As Integer = 0
    Public Property DialAllowed As Boolean = False

End Class
End Namespace
