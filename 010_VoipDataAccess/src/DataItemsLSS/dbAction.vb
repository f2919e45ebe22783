' Record for one action configured on a device: the scenario it activates, its delay, type, pulse
' seconds and off scenario, plus its parameter values.
Namespace DataItemsLSS

    Public Class dbAction
        Public Property MacNum As String = ""
        Public Property ActionID As Integer = 0
        Public Property Description As String = ""
        Public Property ActivateScenarioID As Integer = 0
        Public Property Delay As Integer = 0
        Public Property ActionTypeID As Integer = 0
        Public Property TrackScenario As Boolean = False
        Public Property PulseSecs As Integer = 0
        Public Property OffScenarioID As Integer = 0
        Public Property ActionParams As List(Of dbActionParam) = Nothing

        Public Sub New()
            Try
                ' Replaces the Nothing default, so every instance built through New starts with an
                ' empty list that callers can add dbActionParam items to directly.
                _ActionParams = New List(Of dbActionParam)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub
    End Class

End Namespace
