Namespace DataItems
''' <summary>
''' Database record for parameters common to ALL intercom systems and video streams
''' </summary>
Public Class dbVideoConfig
  Implements ICloneable

  Public Sub New()
    MacNum = ""
    ParamType = 0
    StreamID = 0
    ItemValue = 0
  End Sub

  ''' <summary>
  ''' Gets or sets the MAC address for the associated intercom
  ''' </summary>
  Public Property MacNum() As String
  ''' <summary>
  ''' Gets or sets the video parameter type
  ''' </summary>
  Public Property ParamType() As Integer
  ''' <summary>
  ''' Gets or sets the associated video stream ID
  ''' </summary>
  Public Property StreamID() As Integer
  ''' <summary>
  ''' Gets or sets the value associated with the record type and stream ID fields
  ''' </summary>
  Public Property ItemValue() As Integer

  ''' <summary>
  ''' Gets a string key consisting of the parameter type and stream ID fields
  ''' </summary>
  Public ReadOnly Property ParamKey() As String
    Get
      ' Reads the auto-property backing fields, so the result equals BuildKey(ParamType,
      ' StreamID). E.g. ParamType 3, StreamID 1 gives "3;1".
      Return BuildKey(_ParamType, _StreamID)
    End Get
  End Property

  ''' <summary>
  ''' Builds a key based on the specified parameter type and stream ID values
  ''' </summary>
  ''' <param name="TypeVal">Parameter type to base key on</param>
  ''' <param name="StreamVal">Stream ID value to base key on</param>
  Public Shared Function BuildKey(ByVal TypeVal As Integer, ByVal StreamVal As Integer) As String
    ' The semicolon keeps keys apart that would otherwise run together: 1 and 23 give "1;23",
    ' while 12 and 3 give "12;3".
    Return String.Format("{0};{1}", TypeVal, StreamVal)
  End Function

  Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
    Return Clone()
  End Function

  Public Function Clone() As dbVideoConfig
    ' Shallow copy. Every field is a value type or an immutable string, so the clone can be
    ' changed without touching the original.
    Return DirectCast(Me.MemberwiseClone(), dbVideoConfig)
  End Function

End Class
End Namespace
