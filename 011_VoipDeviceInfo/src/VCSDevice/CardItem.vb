Namespace VCSDevice
''' <summary>
''' Description of one VCS station card type, filled by VCSCardInfo for each card it knows.
''' Ports are zero-based within the card.
''' </summary>
  Public Class CardItem

    Public Property CardType As CardTypes = CardTypes.None
    Public Property TypeID As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property NumStations As Integer = 0
    Public Property HasGroups As Boolean = False
    Public Property IsTalkback As Boolean = False
    Public Property IsSupervised As Boolean = False
    Public Property NumTalkback As Integer = 0

    Public Function Clone() As CardItem
      Return DirectCast(Me.MemberwiseClone(), CardItem)
    End Function

    ''' <summary>
    ''' A port has a station when it lies within the card's station count.
    ''' </summary>
    Public Function HasStation(CardPort As Integer) As Boolean
      Return (CardPort >= 0) AndAlso (CardPort < NumStations)
    End Function

    ''' <summary>
    ''' Only talkback ports carry an input (call switch), so a one-way card has none and the
    ''' extra point of a 12 point card (port 12) has a station but no input.
    ''' </summary>
    Public Function HasInput(CardPort As Integer) As Boolean
      Return IsTalkback AndAlso (CardPort >= 0) AndAlso (CardPort < NumTalkback)
    End Function

    ''' <summary>
    ''' Group membership needs a card that supports groups and a station on the port.
    ''' </summary>
    Public Function HasGroupMems(CardPort As Integer) As Boolean
      Return HasGroups AndAlso HasStation(CardPort)
    End Function

  End Class
End Namespace
