' Extends dbLSSResource with an input's mode and alarm zone number.
Namespace DataItemsLSS

    Public Class dbLSSInput
        Inherits dbLSSResource

        Public Property InputMode As Integer = 0
        Public Property AlarmZone As Integer = 0

    End Class

End Namespace
