Namespace VoipComm
''' <summary>
''' One target of a page: an audio group (DialCode holds the group ID) or one device channel
''' (MacNum, Channel, IPAddr and its dial code). EncryptKey is the key the control messages for
''' this target are encrypted with ("" sends them in the clear).
''' </summary>
Friend Class VoipAudioItem
    Public Property AudioType As CommEnums.AudioPageTypes = CommEnums.AudioPageTypes.Group
    Public Property MacNum As String = ""
    Public Property Channel As Integer = 0
    Public Property IPAddr As String = ""
    Public Property DialCode As String = ""
    Public Property EncryptKey As String = ""
    ''' <summary>
    ''' True while the target takes part in the page.
    ''' </summary>
    Public Property AllowPage As Boolean = False

End Class
End Namespace
