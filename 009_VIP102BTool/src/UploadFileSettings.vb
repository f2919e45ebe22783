''' <summary>
''' Groups the settings for one uploaded file: a destination name, a storage directory, and flags
''' for keeping the upload and for whether a reset is required. The constructor sets both strings to
''' empty and both flags to False. The strings therefore stay non-Nothing until a caller assigns
''' Nothing through a setter.
''' </summary>
Class UploadFileSettings

    Public Sub New()
        DestName = ""
        StorageDir = ""
        KeepUpload = False
        ResetRequired = False
    End Sub

    Private _DestName As String
    Public Property DestName() As String
        Get
            Return _DestName
        End Get
        Set(ByVal value As String)
            _DestName = value
        End Set
    End Property

    Private _StorageDir As String
    Public Property StorageDir() As String
        Get
            Return _StorageDir
        End Get
        Set(ByVal value As String)
            _StorageDir = value
        End Set
    End Property

    Private _KeepUpload As Boolean
    Public Property KeepUpload() As Boolean
        Get
            Return _KeepUpload
        End Get
        Set(ByVal value As Boolean)
            _KeepUpload = value
        End Set
    End Property

    Private _ResetRequired As Boolean
    Public Property ResetRequired() As Boolean
        Get
            Return _ResetRequired
        End Get
        Set(ByVal value As Boolean)
            _ResetRequired = value
        End Set
    End Property

End Class
