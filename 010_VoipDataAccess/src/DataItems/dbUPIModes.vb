' Holds only the MacNum string and two integer mode values. Both mode fields also appear on
' dbUPIProps with the same names and types, so this record is a narrow subset of that fuller one.
Namespace DataItems

  Public Class dbUPIModes

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _MacNum As String = ""
    Private _StoreForward As Integer = 0
    Private _IFMode As Integer = 0

    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(ByVal value As String)
        _MacNum = value
      End Set
    End Property

    Public Property StoreForward() As Integer
      Get
        Return _StoreForward
      End Get
      Set(ByVal value As Integer)
        _StoreForward = value
      End Set
    End Property

    Public Property IFMode() As Integer
      Get
        Return _IFMode
      End Get
      Set(ByVal value As Integer)
        _IFMode = value
      End Set
    End Property

#End Region

  End Class

End Namespace
