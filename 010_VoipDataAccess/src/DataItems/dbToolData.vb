' Holds bookkeeping values for a device: the name and time of the last update, a pending-reset
' flag and a stamp string. dbVerifyInfo has fields with the same four names and types, so code
' that copies between the two must keep them in step.
Namespace DataItems

  ''' <summary> Database structure to hold properties of the device </summary>
  Public Class dbToolData

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _LastUpdateName As String = ""
    ''' <summary>
    ''' Stored as text, not as a date, so any parsing of its format is left to callers.
    ''' </summary>
    Private _LastUpdateTime As String = ""
    Private _ResetRequired As Boolean = False
    Private _SecureStamp As String = ""

    Public Property LastUpdateName() As String
      Get
        Return _LastUpdateName
      End Get
      Set(ByVal value As String)
        _LastUpdateName = value
      End Set
    End Property

    Public Property LastUpdateTime() As String
      Get
        Return _LastUpdateTime
      End Get
      Set(ByVal value As String)
        _LastUpdateTime = value
      End Set
    End Property

    Public Property ResetRequired() As Boolean
      Get
        Return _ResetRequired
      End Get
      Set(ByVal value As Boolean)
        _ResetRequired = value
      End Set
    End Property

    Public Property SecureStamp() As String
      Get
        Return _SecureStamp
      End Get
      Set(ByVal value As String)
        _SecureStamp = value
      End Set
    End Property


#End Region

  End Class

End Namespace
