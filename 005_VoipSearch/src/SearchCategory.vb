''' <summary>
''' One search category the host passes to SetCategories: its ID and the description shown as
''' the group heading.
''' </summary>
Public Class SearchCategory
#Region " Private Members "
    Private _ID As Integer
    Private _Description As String
#End Region

#Region " Properties "
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal val As Integer)
            _ID = val
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal val As String)
            _Description = val
        End Set
    End Property
#End Region

    Public Sub New(ByVal id As Integer, ByVal desc As String)
        _ID = id
        _Description = desc
    End Sub

End Class
