Namespace DataItems
''' <summary>
''' Plain data holder for a SIP address; every property defaults to an empty string or zero, so an
''' unfilled instance never counts as a trunk extension.
''' </summary>
Public Class dbSIPAddress
    Property MacNum As String = ""
    Property Channel As Integer = 0
    Property ExtensionNum As Integer = 0
    Property BaseAddress As String = ""
    Property ProxyAddress As String = ""
    Property Description As String = ""

    Public Function IsTrunkExtension() As Boolean
        Try
            ' True only for Channel exactly 9999 with ExtensionNum 1 or more; extension 0 or below
            ' never counts.
            If Me.Channel = VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL And Me.ExtensionNum >= 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ' Any exception is written to trace output, and callers get False rather than an
            ' exception.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
End Namespace
