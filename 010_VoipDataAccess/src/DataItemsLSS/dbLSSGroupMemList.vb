' Links one resource of a device accessory, given by resource type and index, to a group ID.
Namespace DataItemsLSS
    Public Class dbLSSGroupMemList
        Public Property MacNum As String = ""
        Public Property AccessoryNum As Integer = 0
        Public Property ResourceType As Integer = 0
        Public Property ResourceIndex As Integer = 0
        Public Property GroupID As String = ""

    End Class
End Namespace
