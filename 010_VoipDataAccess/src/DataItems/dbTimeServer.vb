' Holds one time-server entry as plain get/set values: the MacNum string, a numeric ServerID and
' the server address as text, all starting at empty or 0.
Namespace DataItems

  Public Class dbTimeServer

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _MacNum As String = ""
    Private _ServerID As Integer = 0
    Private _ServerAddress As String = ""

    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(ByVal value As String)
        _MacNum = value
      End Set
    End Property

    Public Property ServerID() As Integer
      Get
        Return _ServerID
      End Get
      Set(ByVal value As Integer)
        _ServerID = value
      End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given, with no parsing or checks, so a host name and a numeric address
    ''' look the same here.
    ''' </summary>
    Public Property ServerAddress() As String
      Get
        Return _ServerAddress
      End Get
      Set(ByVal value As String)
        _ServerAddress = value
      End Set
    End Property

#End Region

  End Class

End Namespace
