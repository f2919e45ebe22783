Namespace DataItems
''' <summary>
''' Grouping of video records associated with an intercom device MAC address
''' </summary>
Public Class dbVideoSupport

  Public Sub New()
    ' Delegates with an empty MAC, so both constructors set up the same members.
    Me.New("")
  End Sub

  Public Sub New(ByVal MacAddr As String)
    MacNum = ""

    MacNum = MacAddr
    VersRec = New dbVideoVersion
    ' The version record gets the MAC only here; setting MacNum later does not update VersRec.
    VersRec.MacNum = MacAddr

    ' Both lists start empty, never Nothing.
    DefRecs = New List(Of dbVideoDef)
    ParamRecs = New List(Of dbVideoParam)
  End Sub

  ''' <summary>
  ''' Gets or sets the MAC address associated with the video parameter, trimmed of dash (-) or colon (:) characters
  ''' </summary>
  Public Property MacNum() As String

  ''' <summary>
  ''' Gets or sets the version table record for the current intercom
  ''' </summary>
  Public Property VersRec() As dbVideoVersion

  ''' <summary>
  ''' Gets or sets list of intercom system records for the current intercom
  ''' </summary>
  Public Property DefRecs() As List(Of dbVideoDef)

  ''' <summary>
  ''' Gets or sets list of parameter records applicable to the current intercom
  ''' </summary>
  Public Property ParamRecs() As List(Of dbVideoParam)
End Class
End Namespace
