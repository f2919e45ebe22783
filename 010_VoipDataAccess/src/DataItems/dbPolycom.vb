' Groups a MacNum with an enabled flag, a PolyMCast string and a PolyPort, defaulting to False,
' empty or zero.
Namespace DataItems
Public Class dbPolycom

    Public Property MacNum As String = ""
    Public Property PolyEnabled As Boolean = False
    Public Property PolyMCast As String = ""
    Public Property PolyPort As Integer = 0

End Class
End Namespace
