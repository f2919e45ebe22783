Namespace DataItems
''' <summary>
''' Database record for individual video parameter option configuration values
''' </summary>
Public Class dbVideoParam

  Public Sub New()
    MacNum = ""
    ParamType = 0
    ItemValue = 0
    ItemDesc = ""
    RelValue = 0
    OrderNum = 0
  End Sub

  ''' <summary>
  ''' Gets or sets the MAC address associated with the video parameter, trimmed of dash (-) or colon (:) characters
  ''' </summary>
  Public Property MacNum() As String
  ''' <summary>
  ''' Gets or sets the video parameter type
  ''' </summary>
  Public Property ParamType() As Integer
  ''' <summary>
  ''' Gets or sets the parameter value associated with the parameter type record type
  ''' </summary>
  Public Property ItemValue() As Integer
  ''' <summary>
  ''' Gets or sets the text description of this parameter value and type
  ''' </summary>
  Public Property ItemDesc() As String
  ''' <summary>
  ''' Gets or sets a value used to indicate which parameter values this one is related to
  ''' </summary>
  Public Property RelValue() As Integer
  ''' <summary>
  ''' Gets or sets the order number associated with this parameter value and type
  ''' </summary>
  Public Property OrderNum() As Integer

  ''' <summary>
  ''' Gets a string key consisting of the parameter type and parameter value field
  ''' </summary>
  Public ReadOnly Property ParamKey() As String
    Get
      ' Keyed by type and value, not stream: ParamType 4 with ItemValue 10 gives "4;10".
      ' dbVideoConfig builds keys of the same form from a stream ID, so the two kinds must not
      ' share one lookup.
      Return BuildKey(_ParamType, _ItemValue)
    End Get
  End Property

  ''' <summary>
  ''' Builds a key based on the specified parameter type and parameter ID values
  ''' </summary>
  ''' <param name="TypeVal">Parameter type to base key on</param>
  ''' <param name="IDVal">Parameter ID value to base key on</param>
  Public Shared Function BuildKey(ByVal TypeVal As Integer, ByVal IDVal As Integer) As String
    Return String.Format("{0};{1}", TypeVal, IDVal)
  End Function

End Class
End Namespace
