' Ties a MacNum and Channel to a SecureID and a DialAllowed flag, all defaulted.
Namespace DataItems
Public Class dbPermChannel

    Public Property MacNum As String = ""
    Public Property Channel As Integer = 0
    Public Property SecureID As Integer = 0
    Public Property DialAllowed As Boolean = False

End Class
End Namespace
