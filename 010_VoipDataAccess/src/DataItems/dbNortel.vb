' Holds four settable values, each starting as an empty string or zero.
Namespace DataItems
Public Class dbNortel

    Public Property MacNum As String = ""
    Public Property ItemMac As String = ""
    Public Property Description As String = ""
    Public Property GroupMask As Integer = 0

End Class
End Namespace
