' Record for one audio message stored on a device, keyed by MAC number and message ID, with its
' file name, description, repeat settings, priority and volume offset.
Namespace DataItemsLSS

    Public Class dbAudioFile

        Public Property MacNum As String = ""
        Public Property MessageID As Integer = 0
        Public Property Filename As String = ""
        Public Property Description As String = ""
        Public Property RepeatMode As Integer = 0
        Public Property RepeatValue As Integer = 0
        Public Property RepeatMin As Integer = 0
        Public Property Priority As Integer = 0
        Public Property VolOffset As Integer = 0

    End Class

End Namespace
