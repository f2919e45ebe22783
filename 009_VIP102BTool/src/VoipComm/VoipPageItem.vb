Imports Nortavio.Common

Namespace VoipComm
Friend Class VoipPageItem
    'Define a class that holds enough information to restart a text page.

#Region "Public Properties"
    ''' <summary>
    ''' Date is a value type, so Nothing here means the minimum Date value, not a missing reference.
    ''' </summary>
    Property PageDateTime As Date = Nothing
    Property MsgType As CommEnums.PageMsgTypes = CommEnums.PageMsgTypes.PageUnknown
    Property SourceIP As String = ""
    Property GroupID As String = ""
    Property NumGroups As Integer = 1
    Property Priority As Integer = 0
    Property CodecTag As String = ""
    Property SSRC_String As String = ""
    Property TextSettings As TextPageSettings = Nothing

    ReadOnly Property CodecName As String
        Get
            Dim szName As String = String.Empty

            ' Only the tags "G.711" and "G.722" are looked up through VoipDeviceInfo to get a
            ' readable description.
            Select Case CodecTag
                Case "G.711"
                    szName = VoipDeviceInfo.DeviceInfo.GetCodecDesc(VoipDeviceInfo.DeviceEnums.Codecs.G711)

                Case "G.722"
                    szName = VoipDeviceInfo.DeviceInfo.GetCodecDesc(VoipDeviceInfo.DeviceEnums.Codecs.G722)

                ' Any other tag is returned as it stands, so a tag of "G.729" makes CodecName
                ' return "G.729".
                Case Else
                    szName = CodecTag

            End Select

            Return szName
        End Get
    End Property


#End Region

End Class
End Namespace
