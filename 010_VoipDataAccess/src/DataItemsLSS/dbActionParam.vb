' One parameter value of a device action, identified by MAC number, action ID and parameter index.
Namespace DataItemsLSS

    Public Class dbActionParam

        Public Property MacNum As String = ""
        Public Property ActionID As Integer = 0
        Public Property ParameterIndex As Integer = 0
        Public Property ParameterValue As Integer = 0

    End Class

End Namespace
