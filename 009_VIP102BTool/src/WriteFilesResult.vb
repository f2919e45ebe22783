' Carries the outcome of a file-writing step back to its caller: a success flag, two further
' flags, and a dbToolData object from the imported data-access namespace. The constructor clears
' every flag to False, so an untouched result reports failure.
Imports VoipDataAccess.DataItems

Class WriteFilesResult

    Public Sub New()
        Result = False
        FirmSuggest = False
        HasDefaultGroup = False
        ToolData = Nothing
    End Sub

    Private _Result As Boolean
    Public Property Result() As Boolean
        Get
            Return _Result
        End Get
        Set(ByVal value As Boolean)
            _Result = value
        End Set
    End Property

    Private _FirmSuggest As Boolean
    Public Property FirmSuggest() As Boolean
        Get
            Return _FirmSuggest
        End Get
        Set(ByVal value As Boolean)
            _FirmSuggest = value
        End Set
    End Property

    Private _HasDefaultGroup As Boolean
    Public Property HasDefaultGroup() As Boolean
        Get
            Return _HasDefaultGroup
        End Get
        Set(ByVal value As Boolean)
            _HasDefaultGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until a caller assigns it, so check before dereferencing.
    ''' </summary>
    Private _ToolData As dbToolData
    Public Property ToolData() As dbToolData
        Get
            Return _ToolData
        End Get
        Set(ByVal value As dbToolData)
            _ToolData = value
        End Set
    End Property

End Class
