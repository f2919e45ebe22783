''' <summary>
''' Event data carrying a result count, which is 0 unless the constructor receives one.
''' </summary>
Public Class SettingsArgs : Inherits EventArgs
    Public Property NumResults As Integer = 0

    Public Sub New()
        ' Do nothing
    End Sub
    Public Sub New(count As Integer)
        NumResults = count
    End Sub
End Class
