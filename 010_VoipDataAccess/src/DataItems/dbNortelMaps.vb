' Pairs a MacNum with a GroupNum and a GroupID, both starting empty or zero.
Namespace DataItems
Public Class dbNortelMaps

    Public Property MacNum As String = ""
    Public Property GroupNum As Integer = 0
    Public Property GroupID As String = ""

End Class
End Namespace
