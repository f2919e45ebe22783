' Holds a database version number, a tag and a tool version string.
Namespace DataItems
    Public Class dbVersion

        Public Property DBVersion As Integer = 0
        Public Property DBTag As String = ""
        Public Property ToolVers As String = ""

    End Class

End Namespace
