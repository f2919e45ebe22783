' Pairs a device MAC number with an endpoint number.
Namespace DataItemsLSS
    Public Class dbLSSModuleNum

        Public Property MacNum As String = ""
        Public Property EndPointNum As Integer = 0


    End Class
End Namespace
