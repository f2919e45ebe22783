' Carries a MacNum and an integer PageTimer, starting empty and zero.
Namespace DataItems
Public Class dbNortelProps

    Public Property MacNum As String = ""
    Public Property PageTimer As Integer = 0

End Class
End Namespace
