Imports VoipDeviceInfo

Namespace VoipComm
Friend Class AudioPageInfo

    Public Property Priority As Integer

    Public Property AckFlag As CommEnums.PageAckFlags

    Public Property VolumeFlag As CommEnums.PageVolFlags

    Public Property VolumeValue As Integer

    Public Property UseChannelCode As Boolean

    Public Property CodecList As List(Of CodecInfo)

    Public Sub New()

        Priority = 10
        AckFlag = CommEnums.PageAckFlags.None
        VolumeFlag = CommEnums.PageVolFlags.Ignore
        VolumeValue = 0
        UseChannelCode = False
        CodecList = New List(Of CodecInfo)

    End Sub

    Public ReadOnly Property HasCodecs As Boolean
        Get
            ' CodecList has a public setter and may be set to Nothing, which counts as no codecs.
            If CodecList Is Nothing OrElse CodecList.Count = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Errors are traced, not thrown, and end in False, so callers skip the message on failure.
    ''' </summary>
    Public Function NeedsMultiCodecMsg() As Boolean

        Try
            If CodecList IsNot Nothing Then
                If CodecList.Count > 1 Then
                    'more than one codec selected, definitely need a codec channel assignment msg
                    Return True
                Else
                    'see if the one codec chosen requires an ID
                    For Each VoipCodec As CodecInfo In CodecList
                        ' A single codec still needs the assignment message unless it is CODEC_UNDEF; an
                        ' empty list never does.
                        If VoipCodec.Codec <> DeviceEnums.Codecs.CODEC_UNDEF Then
                            Return True
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

        Return False

    End Function

End Class

Friend Class CodecInfo
    Public Codec As DeviceEnums.Codecs
    Public SSRC As UInt32
    Public PacketTime As Integer

    Public Sub New(ByVal CodecType As DeviceEnums.Codecs)
        Codec = CodecType
    End Sub

End Class
End Namespace
