' Extends the fields inherited from dbLSSResource with audio input settings: input type, manual
' paging flag, anti-feedback, codec, input volume and Vox flag.
Namespace DataItemsLSS

    Public Class dbLSSAudioInput
        Inherits dbLSSResource

        Public Property InputType As Integer = 0
        Public Property IsManPage As Boolean = False
        Public Property AntiFeedback As Boolean = False
        Public Property CodecType As Integer = 0
        Public Property InVol As Integer = 0
        Public Property Vox As Boolean = False

    End Class

End Namespace
