' Holds one time-zone row and builds a display label from it. ToString uses only the offset text
' and the description. The index, the DST flag and the zone name are stored but have no effect on
' the label.
Namespace DataItems

  ''' <summary>Database structure to hold time zone data</summary>
  Public Class dbTimeZone

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _MacNum As String = ""
    Private _ZoneIndex As Integer = 0
    Private _OffsetStr As String = ""
    ''' <summary>
    ''' This is an Integer rather than a Boolean, so it can hold values other than 0 and 1; callers
    ''' decide what they mean.
    ''' </summary>
    Private _DSTFlag As Integer = 0
    Private _ZoneName As String = ""
    Private _ZoneDesc As String = ""

    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(ByVal value As String)
        _MacNum = value
      End Set
    End Property

    Public Property ZoneIndex() As Integer
      Get
        Return _ZoneIndex
      End Get
      Set(ByVal value As Integer)
        _ZoneIndex = value
      End Set
    End Property

    Public Property OffsetStr() As String
      Get
        Return _OffsetStr
      End Get
      Set(ByVal value As String)
        _OffsetStr = value
      End Set
    End Property

    Public Property DSTFlag() As Integer
      Get
        Return _DSTFlag
      End Get
      Set(ByVal value As Integer)
        _DSTFlag = value
      End Set
    End Property

    Public Property ZoneName() As String
      Get
        Return _ZoneName
      End Get
      Set(ByVal value As String)
        _ZoneName = value
      End Set
    End Property

    Public Property ZoneDesc() As String
      Get
        Return _ZoneDesc
      End Get
      Set(ByVal value As String)
        _ZoneDesc = value
      End Set
    End Property
#End Region

    ''' <summary>
    ''' Builds the label from whichever parts are non-empty. For example, OffsetStr "-05:00" with
    ''' ZoneDesc "Eastern" gives "( UTC -05:00 ) : Eastern", a description alone gives "Eastern",
    ''' and both empty give "". If a property was set to Nothing, its Length call throws and the
    ''' Catch returns whatever text was built before that point.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim strReturn As String = ""
      Try
        If _OffsetStr.Length > 0 Then
          strReturn = "( UTC " + _OffsetStr + " )"
        End If
        If _ZoneDesc.Length > 0 Then
          If strReturn.Length = 0 Then
            strReturn = _ZoneDesc
          Else
            strReturn &= " : " & _ZoneDesc
          End If
        End If
        Return strReturn
      Catch ex As Exception
        Return strReturn
      End Try
    End Function

  End Class

End Namespace
