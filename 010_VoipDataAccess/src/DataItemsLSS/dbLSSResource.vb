' Base class for dbLSSRelay, dbNAC and dbZoneAnnunciator, holding the fields they share. MacNum
' and DialCode are kept as strings, alongside two integer indexes, and all start empty or zero.
Namespace DataItemsLSS
Public Class dbLSSResource
    Private _MacNum As String = ""
    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' AccessoryNum and ResourceIndex are stored independently, with no uniqueness or range check.
    ''' Two objects can therefore hold the same pair, and callers must handle that.
    ''' </summary>
    Private _AccessoryNum As Integer = 0
    Public Property AccessoryNum() As Integer
        Get
            Return _AccessoryNum
        End Get
        Set(ByVal value As Integer)
            _AccessoryNum = value
        End Set
    End Property
    Private _ResourceIndex As Integer = 0
    Public Property ResourceIndex() As Integer
        Get
            Return _ResourceIndex
        End Get
        Set(ByVal value As Integer)
            _ResourceIndex = value
        End Set
    End Property
    Private _DialCode As String = ""
    Public Property DialCode() As String
        Get
            Return _DialCode
        End Get
        Set(ByVal value As String)
            _DialCode = value
        End Set
    End Property
    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
End Class
End Namespace
