Namespace DataItems
''' <summary>
''' Database record for video parameter version table
''' </summary>
Public Class dbVideoVersion

  ''' <summary>
  ''' Both fields start as empty strings rather than Nothing; VersionNum is held as text, not as a
  ''' number.
  ''' </summary>
  Public Sub New()
    MacNum = ""
    VersionNum = ""
  End Sub

  ''' <summary>
  ''' Gets or sets the MAC address associated with the video parameter version number, trimmed of dash (-) or colon (:) characters
  ''' </summary>
  Public Property MacNum() As String
  ''' <summary>
  ''' Gets or sets the version number associated with the MAC address in this record
  ''' </summary>
  Public Property VersionNum() As String

End Class
End Namespace
