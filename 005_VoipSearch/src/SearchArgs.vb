''' <summary>
''' Event data carrying the text of one search request, which is empty by default or whatever the
''' constructor receives.
''' </summary>
Public Class SearchArgs : Inherits EventArgs
#Region " Private Members "
    Private _SearchString As String = ""
#End Region

#Region " Properties "
    Public Property SearchString() As String
        Get
            Return _SearchString
        End Get
        Set(ByVal val As String)
            _SearchString = val
        End Set
    End Property
#End Region

    Public Sub New()
        SearchString = ""
    End Sub
    Public Sub New(ByVal str As String)
        _SearchString = str
    End Sub
End Class
