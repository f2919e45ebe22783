''' <summary>
''' Holds a channel size setting that starts at 4, with both the large-size flags off.
''' </summary>
Public Class ChannelSizeInfo

  Public Sub New()
    Me.AllowLarge = False
    Me.LargePossible = False
    Me.ChannelSize = 4
  End Sub

  Public Property AllowLarge As Boolean
  Public Property LargePossible As Boolean
  Public Property ChannelSize As Integer
End Class
