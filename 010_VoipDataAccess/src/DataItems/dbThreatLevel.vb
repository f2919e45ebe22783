' Holds one record of plain get/set values with no logic of its own: an indexed, described entry
' with a priority range, three on/off flags and a ClearGroup string. Every field starts at an
' empty string, zero or False, so a newly built instance describes a zero-width range with all
' flags off until a caller fills it in.
Namespace DataItems

  Public Class dbThreatLevel

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The same MacNum string appears on the other records in this namespace, so rows for one unit
    ''' can be matched on it.
    ''' </summary>
    Private _MacNum As String = ""
    Private _ItemIndex As Integer = 0
    Private _Description As String = ""
    ''' <summary>
    ''' The setters accept any pair, including a minimum above the maximum, so callers must keep the
    ''' two in order; both start at 0, a single-value range.
    ''' </summary>
    Private _MinPriority As Integer = 0
    Private _MaxPriority As Integer = 0
    Private _UseAudio As Boolean = False
    Private _UseText As Boolean = False
    Private _ClearGroup As String = ""
    Private _Blink As Boolean = False

    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(ByVal value As String)
        _MacNum = value
      End Set
    End Property

    Public Property ItemIndex() As Integer
      Get
        Return _ItemIndex
      End Get
      Set(ByVal value As Integer)
        _ItemIndex = value
      End Set
    End Property

    Public Property Description() As String
      Get
        Return _Description
      End Get
      Set(ByVal value As String)
        _Description = value
      End Set
    End Property

    Public Property MinPriority() As Integer
      Get
        Return _MinPriority
      End Get
      Set(ByVal value As Integer)
        _MinPriority = value
      End Set
    End Property

    Public Property MaxPriority() As Integer
      Get
        Return _MaxPriority
      End Get
      Set(ByVal value As Integer)
        _MaxPriority = value
      End Set
    End Property

    Public Property UseAudio() As Boolean
      Get
        Return _UseAudio
      End Get
      Set(ByVal value As Boolean)
        _UseAudio = value
      End Set
    End Property

    Public Property UseText() As Boolean
      Get
        Return _UseText
      End Get
      Set(ByVal value As Boolean)
        _UseText = value
      End Set
    End Property

    ''' <summary>
    ''' Kept as free text rather than a number, and empty by default.
    ''' </summary>
    Public Property ClearGroup() As String
      Get
        Return _ClearGroup
      End Get
      Set(ByVal value As String)
        _ClearGroup = value
      End Set
    End Property

    Public Property Blink() As Boolean
      Get
        Return _Blink
      End Get
      Set(ByVal value As Boolean)
        _Blink = value
      End Set
    End Property

#End Region

  End Class

End Namespace
