Namespace DataItems
''' <summary>
''' Database record for parameters specific to particular intercom systems
''' </summary>
Public Class dbVideoDef

  Public Sub New()
    MacNum = ""
    SystemID = 0
    ParamType = 0
    StreamID = 0
    ItemValue = 0
  End Sub

  ''' <summary>
  ''' Gets or sets the MAC address associated with the video parameter, trimmed of dash (-) or colon (:) characters
  ''' </summary>
  Public Property MacNum() As String
  ''' <summary>
  ''' Gets or sets the intercom system ID
  ''' </summary>
  Public Property SystemID() As Integer
  ''' <summary>
  ''' Gets or sets the video parameter type
  ''' </summary>
  Public Property ParamType() As Integer
  ''' <summary>
  ''' Gets or sets the stream ID
  ''' </summary>
  Public Property StreamID() As Integer
  ''' <summary>
  ''' Gets or sets the value associated with the record type and stream ID fields
  ''' </summary>
  Public Property ItemValue() As Integer

  ''' <summary>
  ''' Gets a string key consisting of the system ID, parameter type and stream ID fields
  ''' </summary>
  Public ReadOnly Property ParamKey() As String
    Get
      ' MacNum is not part of the key, so keys are unique only among records of one device. E.g.
      ' SystemID 2, ParamType 3, StreamID 1 gives "2;3;1".
      Return BuildKey(_SystemID, _ParamType, _StreamID)
    End Get
  End Property

  ''' <summary>
  ''' Builds a key based on the specified system ID, parameter type and stream ID values
  ''' </summary>
  ''' <param name="SysVal">System ID number to base key on</param>
  ''' <param name="TypeVal">Parameter type to base key on</param>
  ''' <param name="StreamVal">Stream ID value to base key on</param>
  Public Shared Function BuildKey(ByVal SysVal As Integer, ByVal TypeVal As Integer, ByVal StreamVal As Integer) As String
    ' Three parts, so these keys never equal the two-part keys built by the config and parameter
    ' records.
    Return String.Format("{0};{1};{2}", SysVal, TypeVal, StreamVal)
  End Function

End Class
End Namespace
