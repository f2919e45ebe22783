''' <summary>
''' Assembly-level attribute that carries a release date as plain text; the constructor stores the
''' string unparsed and the DateReleased property reads or replaces it.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)> _
Friend Class AssemblyDateReleasedAttribute
    Inherits Attribute

    Private _DateReleased As String = ""
    Public Property DateReleased() As String
        Get
            Return _DateReleased
        End Get
        Set(ByVal value As String)
            _DateReleased = value
        End Set
    End Property

    Public Sub New(ByVal strDate As String)
        Try
            _DateReleased = strDate
        Catch ex As Exception
        End Try
    End Sub

End Class
