' Extends dbLSSResource with audio output settings: codec type, output volume and monitor flag.
Namespace DataItemsLSS

    Public Class dbLSSAudioOutput
        Inherits dbLSSResource

        Public Property CodecType As Integer = 0
        Public Property OutVol As Integer = 0
        Public Property Monitor As Boolean = False

    End Class

End Namespace
