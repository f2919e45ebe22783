''' <summary>
''' Holds one search hit as event data: key, category, match text, description, index value and
''' text, image index and details. The constructor sets all strings to empty, CategoryID to 0, and
''' IndexValue and ImageIndex to -1. DisplayText uses Description when it has non-blank text,
''' otherwise ItemKey. It then appends " : " and IndexDesc when IndexValue is zero or more and
''' IndexDesc is non-blank. For example, Description "Line", IndexValue 2 and IndexDesc "Ext" give
''' "Line : Ext", while IndexValue -1 gives just "Line". Any exception makes it fall back to
''' ItemKey.
''' </summary>
Public Class SearchResult : Inherits EventArgs
#Region " Private Members "
    Private _ItemKey As String
    Private _CategoryID As Integer
    Private _MatchValue As String
    Private _Description As String
    Private _IndexValue As Integer
    Private _IndexDesc As String
    Private _ImageIndex As Integer
    Private _DetailsText As String
#End Region

#Region " Properties "
    Public Property ItemKey() As String
        Get
            Return _ItemKey
        End Get
        Set(ByVal val As String)
            _ItemKey = val
        End Set
    End Property

    Public Property CategoryID() As Integer
        Get
            Return _CategoryID
        End Get
        Set(ByVal val As Integer)
            _CategoryID = val
        End Set
    End Property

    Public Property MatchValue() As String
        Get
            Return _MatchValue
        End Get
        Set(ByVal val As String)
            _MatchValue = val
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

    Public Property IndexValue() As Integer
        Get
            Return _IndexValue
        End Get
        Set(ByVal val As Integer)
            _IndexValue = val
        End Set
    End Property

    Public Property IndexDesc() As String
        Get
            Return _IndexDesc
        End Get
        Set(ByVal val As String)
            _IndexDesc = val
        End Set
    End Property

    Public Property ImageIndex() As Integer
        Get
            Return _ImageIndex
        End Get
        Set(ByVal val As Integer)
            _ImageIndex = val
        End Set
    End Property

    Public Property DetailsText() As String
        Get
            Return _DetailsText
        End Get
        Set(ByVal val As String)
            _DetailsText = val
        End Set
    End Property


    Public ReadOnly Property DisplayText() As String
        Get
            Dim res As String = ""
            Try
                If Not (Description Is Nothing) AndAlso Description.Trim.Length > 0 Then
                    res = Description
                End If
                If res.Length = 0 Then
                    res = ItemKey
                End If
                If IndexValue >= 0 AndAlso Not (IndexDesc Is Nothing) AndAlso IndexDesc.Trim.Length > 0 Then
                    res &= " : " & IndexDesc
                End If
            Catch ex As Exception
                res = ItemKey
            End Try
            Return res
        End Get
    End Property
#End Region

    Public Sub New()
        Me.ItemKey = ""
        Me.CategoryID = 0
        Me.MatchValue = ""
        Me.Description = ""
        Me.IndexValue = -1
        Me.IndexDesc = ""
        Me.ImageIndex = -1
        Me.DetailsText = ""
    End Sub

End Class
