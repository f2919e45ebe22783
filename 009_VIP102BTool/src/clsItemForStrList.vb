''' <summary>
''' String-keyed list entry holding a string value, display text and an optional tag object.
''' ToString yields only the description, so list controls show the text while callers read the key
''' back through ItemVal. Both constructors copy their arguments directly, and only the longer one
''' sets a tag.
''' </summary>
Class clsItemForStrList

    ''' <summary>
    ''' Starts empty, but a constructor given Nothing stores Nothing here.
    ''' </summary>
    Private _ItemVal As String = ""
    Public Property ItemVal() As String
        Get
            Return _ItemVal
        End Get
        Set(ByVal value As String)
            _ItemVal = value
        End Set
    End Property

    Private _ItemDesc As String = ""
    Public Property ItemDesc() As String
        Get
            Return _ItemDesc
        End Get
        Set(ByVal value As String)
            _ItemDesc = value
        End Set
    End Property

    Private _ItemTag As Object = Nothing
    Public Property ItemTag() As Object
        Get
            Return _ItemTag
        End Get
        Set(ByVal value As Object)
            _ItemTag = value
        End Set
    End Property

    ''' <summary>
    ''' The tag is left Nothing; the three-argument overload supplies one.
    ''' </summary>
    Public Sub New(ByVal Value As String, ByVal Description As String)
        Try
            _ItemVal = Value
            _ItemDesc = Description
            _ItemTag = Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub New(ByVal Value As String, ByVal Description As String, ByVal TagValue As Object)
        Try
            _ItemVal = Value
            _ItemDesc = Description
            _ItemTag = TagValue
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Return _ItemDesc
    End Function

End Class
