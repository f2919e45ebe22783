Namespace DataItems
''' <summary>
''' Database record for main video stream parameters
''' </summary>
Public Class dbVideoMain

  Public Sub New()
    MacNum = ""
    PhoneSystem = 0
    DvrStream = 0
    DvrPort = 0
    DvrDest = ""
    DvrRtpPload = 0
  End Sub

  ''' <summary>
  ''' Gets or sets the MAC address associated with the video main configuration record, trimmed of dash (-) or colon (:) characters
  ''' </summary>
  Public Property MacNum() As String
  ''' <summary>
  ''' Gets or sets the associated intercom system ID
  ''' </summary>
  Public Property PhoneSystem() As Integer
  ''' <summary>
  ''' Gets or sets the associated DVR stream ID
  ''' </summary>
  Public Property DvrStream() As Integer
  ''' <summary>
  ''' Gets or sets the video stream port number
  ''' </summary>
  Public Property DvrPort() As Integer
  ''' <summary>
  ''' Gets or sets the video stream destination IP address
  ''' </summary>
  Public Property DvrDest() As String
  ''' <summary>
  ''' Gets or sets the video stream RTP payload ID value
  ''' </summary>
  Public Property DvrRtpPload() As Integer

  ''' <summary>
  ''' Compares the video stream fields of this object to another object 
  ''' </summary>
  ''' <param name="obj">Video main object to compare to</param>
  ''' <returns>True if the video stream fields match, otherwise False</returns>
  Public Function Dvr_Matches(ByVal obj As dbVideoMain) As Boolean
    ' Only the four DVR fields are compared. MacNum and PhoneSystem are ignored, so records of
    ' different devices can match.
    Try
      Dim RetVal As Boolean = False

      ' A null argument returns False.
      If Not (obj Is Nothing) Then
        ' The first differing field gives False. DvrDest uses VB string comparison, where Nothing
        ' equals an empty string.
        If (Me.DvrStream <> obj.DvrStream) Then
          RetVal = False
        ElseIf (Me.DvrPort <> obj.DvrPort) Then
          RetVal = False
        ElseIf (Me.DvrDest <> obj.DvrDest) Then
          RetVal = False
        ElseIf (Me.DvrRtpPload <> obj.DvrRtpPload) Then
          RetVal = False
        Else
          RetVal = True
        End If
      End If

      Return RetVal
    Catch ex As Exception
      Return False
    End Try
  End Function

End Class


End Namespace
