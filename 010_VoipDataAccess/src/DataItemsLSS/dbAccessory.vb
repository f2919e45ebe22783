' Record for one accessory on a device, keyed by MAC number and accessory number, with configured
' and detected type codes.
Namespace DataItemsLSS

    Public Class dbAccessory

        Public Property MacNum As String = ""
        Public Property AccessoryNum As Integer = 0
        Public Property AccessoryType As Integer = 0
        Public Property DetectedType As Integer = 0
        Public Property TypeLabel As String = ""

    End Class

End Namespace
