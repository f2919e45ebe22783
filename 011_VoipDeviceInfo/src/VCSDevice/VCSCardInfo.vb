' Keeps a table of station card descriptions for a VCS device type and answers questions about
' which cards and ports have groups, inputs, stations or talkback. InitCardInfo must run first: it
' fills m_Order with the card types allowed for the device type and m_Cards with one CardItem per
' type. Until then the dictionary is empty, so every query returns False or an empty list.
' Absolute channel numbers are split into a card index and a port on that card, using 24 ports per
' card. Every public method catches exceptions, traces them and returns a default value.
Imports System.Text
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VCSDeviceInfo

Namespace VCSDevice
''' <summary>
''' Methods for determining VCS card types and numbers of stations
''' </summary>
  Public Class VCSCardInfo

    ''' <summary>
    ''' All absolute-port arithmetic in this class depends on this value, and changing it renumbers
    ''' every channel. For example, absolute port 50 is card 2, port 2.
    ''' </summary>
    Public Const MAX_CARD_PORTS As Integer = 24 'maximum ports on a card (0-23)

    ''' <summary>
    ''' Keeps the order in which types were registered by InitCardInfo. GetItems and GetValidTypes
    ''' return results in this order.
    ''' </summary>
    Private m_Order As List(Of CardTypes) = Nothing 'list of cards for DevType
    ''' <summary>
    ''' Keyed by card type. It stays empty until InitCardInfo registers the types in m_Order.
    ''' </summary>
    Private m_Cards As Dictionary(Of CardTypes, CardItem) = Nothing 'dictionary of card info items

    ''' <summary>
    ''' Leaves both collections empty, so callers must still call InitCardInfo before any query can
    ''' return True.
    ''' </summary>
    Public Sub New()
      Try
        m_Order = New List(Of CardTypes)
        m_Cards = New Dictionary(Of CardTypes, CardItem)
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
      End Try
    End Sub

    ''' <summary>
    ''' ChannelNum is an absolute port, and CardList holds card-type values indexed by card number.
    ''' For example, ChannelNum 30 with two cards becomes card 1, port 6, so CardList(1) is checked.
    ''' ChannelNum 48 becomes card 2, which is out of range for two cards, so the result is False.
    ''' The port test itself is delegated to the CardItem.
    ''' </summary>
    Public Function HasGroupMems(ChannelNum As Integer,
                                 CardList As List(Of Integer)) As Boolean
      Dim blnRet As Boolean = False
      Try
        blnRet = False
        If (CardList IsNot Nothing) AndAlso (CardList.Count > 0) Then
          Dim CardNum As Integer = GetCardNum(ChannelNum)
          Dim CardPort As Integer = GetCardPort(ChannelNum)
          ' A negative ChannelNum makes both helpers return -1, so it is rejected here. This check
          ' also stops CardList.Item from being read past its end.
          If (CardPort >= 0) And (CardNum >= 0) And (CardNum < CardList.Count) Then
            Dim CardType As Integer = CardList.Item(CardNum)
            ' None and Unknown are skipped. Any other type that InitCardInfo did not register also
            ' gives False through the ContainsKey test.
            If (CardType <> CardTypes.None) And (CardType <> CardTypes.Unknown) Then
              If m_Cards.ContainsKey(CardType) Then
                If m_Cards.Item(CardType).HasGroupMems(CardPort) Then
                  blnRet = True
                End If
              End If
            End If
          End If
        End If
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return blnRet
      End Try
    End Function

    ''' <summary>
    ''' Uses the same channel-to-card lookup as HasGroupMems, but asks the card item whether the
    ''' port has an input.
    ''' </summary>
    Public Function HasInput(ChannelNum As Integer,
                             CardList As List(Of Integer)) As Boolean
      Dim blnRet As Boolean = False
      Try
        blnRet = False
        If (CardList IsNot Nothing) AndAlso (CardList.Count > 0) Then
          Dim CardNum As Integer = GetCardNum(ChannelNum)
          Dim CardPort As Integer = GetCardPort(ChannelNum)
          If (CardPort >= 0) And (CardNum >= 0) And (CardNum < CardList.Count) Then
            Dim CardType As Integer = CardList.Item(CardNum)
            If (CardType <> CardTypes.None) And (CardType <> CardTypes.Unknown) Then
              If m_Cards.ContainsKey(CardType) Then
                If m_Cards.Item(CardType).HasInput(CardPort) Then
                  blnRet = True
                End If
              End If
            End If
          End If
        End If
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return blnRet
      End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup again, and delegates the per-port station test to the registered
    ''' CardItem.
    ''' </summary>
    Public Function HasStation(ChannelNum As Integer,
                               CardList As List(Of Integer)) As Boolean
      Dim blnRet As Boolean = False
      Try
        blnRet = False
        If (CardList IsNot Nothing) AndAlso (CardList.Count > 0) Then
          Dim CardNum As Integer = GetCardNum(ChannelNum)
          Dim CardPort As Integer = GetCardPort(ChannelNum)
          If (CardPort >= 0) And (CardNum >= 0) And (CardNum < CardList.Count) Then
            Dim CardType As Integer = CardList.Item(CardNum)
            If (CardType <> CardTypes.None) And (CardType <> CardTypes.Unknown) Then
              If m_Cards.ContainsKey(CardType) Then
                If m_Cards.Item(CardType).HasStation(CardPort) Then
                  blnRet = True
                End If
              End If
            End If
          End If
        End If
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return blnRet
      End Try
    End Function

    ''' <summary>
    ''' Returns True as soon as any registered card in the list reports HasGroups. An empty list, a
    ''' null list, or a list containing only None, Unknown or unregistered types returns False.
    ''' </summary>
    Public Function HasGroupCards(CardList As List(Of Integer)) As Boolean
      Dim blnRet As Boolean = False
      Try
        blnRet = False
        If (CardList IsNot Nothing) AndAlso (CardList.Count > 0) Then
          If (m_Cards IsNot Nothing) Then
            For Each CardType As Integer In CardList
              If (CardType <> CardTypes.None) And (CardType <> CardTypes.Unknown) Then
                If m_Cards.ContainsKey(CardType) Then
                  If m_Cards.Item(CardType).HasGroups Then
                    blnRet = True
                    Exit For
                  End If
                End If
              End If
            Next
          End If
        End If
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return blnRet
      End Try
    End Function

    ''' <summary>
    ''' A card counts here when its registered item has at least one station. The scan stops at the
    ''' first match.
    ''' </summary>
    Public Function HasStationCards(CardList As List(Of Integer)) As Boolean
      Dim blnRet As Boolean = False
      Try
        blnRet = False
        If (CardList IsNot Nothing) AndAlso (CardList.Count > 0) Then
          If (m_Cards IsNot Nothing) Then
            For Each CardType As Integer In CardList
              If (CardType <> CardTypes.None) And (CardType <> CardTypes.Unknown) Then
                If m_Cards.ContainsKey(CardType) Then
                  If m_Cards.Item(CardType).NumStations > 0 Then
                    blnRet = True
                    Exit For
                  End If
                End If
              End If
            Next
          End If
        End If
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return blnRet
      End Try
    End Function

    ''' <summary>
    ''' Both conditions must hold. The one-way paging card has IsTalkback False, so a list holding
    ''' only that card returns False.
    ''' </summary>
    Public Function HasTalkbackCards(CardList As List(Of Integer)) As Boolean
      Dim blnRet As Boolean = False
      Try
        blnRet = False
        If (CardList IsNot Nothing) AndAlso (CardList.Count > 0) Then
          If (m_Cards IsNot Nothing) Then
            For Each CardType As Integer In CardList
              If (CardType <> CardTypes.None) And (CardType <> CardTypes.Unknown) Then
                If m_Cards.ContainsKey(CardType) Then
                  If (m_Cards.Item(CardType).IsTalkback) AndAlso (m_Cards.Item(CardType).NumTalkback > 0) Then
                    blnRet = True
                    Exit For
                  End If
                End If
              End If
            Next
          End If
        End If
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return blnRet
      End Try
    End Function

    ''' <summary>
    ''' Rebuilds both collections from scratch, so calling it again for another device type discards
    ''' the earlier entries. Only DevVCSHybrid and DevVCSExpand get card types. Every other type
    ''' leaves both collections empty and still returns True.
    ''' </summary>
    Public Function InitCardInfo(DevType As DeviceEnums.DeviceTypes) As Boolean
      Try
        Dim blnRet As Boolean = True
        'configure card dictionary
        If m_Cards Is Nothing Then
          m_Cards = New Dictionary(Of CardTypes, CardItem)
        Else
          ' Clearing is required because the Add helpers use Dictionary.Add, which throws on a key
          ' that already exists. That exception would make the helper log the error and return
          ' False.
          m_Cards.Clear()
        End If
        'configure the card order using the device type
        If m_Order Is Nothing Then
          m_Order = New List(Of CardTypes)
        Else
          m_Order.Clear()
        End If
        Select Case DevType
          Case DeviceEnums.DeviceTypes.DevVCSHybrid, DeviceEnums.DeviceTypes.DevVCSExpand
            m_Order.Add(CardTypes.StationTB) 'TCM - no capability for input switch
            m_Order.Add(CardTypes.StationOW) 'STX
            m_Order.Add(CardTypes.StationSuper) 'TCS - Supervised TB card - no capability for input switch
            m_Order.Add(CardTypes.StationHalf25V) 'TCM12 TB card
            m_Order.Add(CardTypes.StationFull25V) 'TCM24 TB card
          ' No card types are listed here, so the registration loop below does nothing.
          Case Else
        End Select
        'add card settings to dictionary
        For Each CardType As CardTypes In m_Order
          ' A failure for one type does not stop the remaining types from being registered. The
          ' overall result is False if any of them fails.
          If Not AddCardItem(DevType, CardType) Then
            blnRet = False
          End If
        Next
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for a type that is not registered. For a registered type it returns the
    ''' stored item's Clone() result rather than the dictionary entry itself.
    ''' </summary>
    Public Function GetItem(CardType As CardTypes) As CardItem
      Try
        Dim [cObj] As CardItem = Nothing
        If m_Cards.ContainsKey(CardType) Then
          [cObj] = m_Cards.Item(CardType).Clone()
        End If
        Return [cObj]
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Builds the list in m_Order sequence through GetItem, skipping types that have no dictionary
    ''' entry. It returns Nothing only when an exception occurs.
    ''' </summary>
    Public Function GetItems() As List(Of CardItem)
      Try
        Dim objList As New List(Of CardItem)
        Dim dcObj As CardItem
        If m_Order IsNot Nothing Then
          For Each CardType As CardTypes In m_Order
            dcObj = GetItem(CardType)
            If dcObj IsNot Nothing Then
              objList.Add(dcObj)
            End If
          Next
        End If
        Return objList
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Copies m_Order into a new list, so a caller that changes the result does not change the
    ''' stored order.
    ''' </summary>
    Public Function GetValidTypes() As List(Of CardTypes)
      Try
        Dim CardList As New List(Of CardTypes)
        If m_Order IsNot Nothing Then
          For Each CardType As CardTypes In m_Order
            CardList.Add(CardType)
          Next
        End If
        Return CardList
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return Nothing
      End Try
    End Function


    ''' <summary>
    ''' This is the inverse of GetCardNum and GetCardPort. For example, card 2, port 5 gives 2*24+5
    ''' = 53. A negative card, a negative port or a port of 24 or more gives -1.
    ''' </summary>
    Public Shared Function GetAbsPort(CardNum As Integer, PortNum As Integer) As Integer
      Try
        Dim iRet As Integer = -1
        If (CardNum >= 0) AndAlso (PortNum >= 0) And (PortNum < MAX_CARD_PORTS) Then
          iRet = CardNum * MAX_CARD_PORTS + PortNum
        End If
        Return iRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return -1
      End Try
    End Function

    ''' <summary>
    ''' Uses integer division: absolute port 47 gives card 1, and 48 gives card 2. A negative input
    ''' gives -1.
    ''' </summary>
    Public Shared Function GetCardNum(AbsPort As Integer) As Integer
      Try
        Dim iRet As Integer = -1
        If (AbsPort >= 0) Then
          iRet = AbsPort \ MAX_CARD_PORTS
        End If
        Return iRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return -1
      End Try
    End Function

    ''' <summary>
    ''' Returns the remainder after dividing by 24: absolute port 47 gives port 23, and 48 gives
    ''' port 0.
    ''' </summary>
    Public Shared Function GetCardPort(AbsPort As Integer) As Integer
      Try
        Dim iRet As Integer = -1
        If (AbsPort >= 0) Then
          iRet = AbsPort Mod MAX_CARD_PORTS
        End If
        Return iRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return -1
      End Try
    End Function

    ''' <summary>
    ''' Does no range checking. Card 1 gives 47, and a negative card number gives a negative result.
    ''' </summary>
    Public Shared Function GetMaxPort(CardNum As Integer) As Integer
      Return CardNum * MAX_CARD_PORTS + (MAX_CARD_PORTS - 1)
    End Function

    ''' <summary>
    ''' Returns the first absolute port on the card, for example 24 for card 1. Like GetMaxPort, it
    ''' does not validate its input.
    ''' </summary>
    Public Shared Function GetMinPort(CardNum As Integer) As Integer
      Return CardNum * MAX_CARD_PORTS
    End Function

    ''' <summary>
    ''' Rounds up to whole cards. For example, 25 ports need 2 cards, and 48 ports also need 2. Zero
    ''' or negative input gives 0.
    ''' </summary>
    Public Shared Function GetNumCards(NumPorts As Integer) As Integer
      Dim iRet As Integer = 0
      If (NumPorts > 0) Then
        If (NumPorts Mod MAX_CARD_PORTS) = 0 Then
          iRet = NumPorts \ MAX_CARD_PORTS
        Else
          iRet = (NumPorts \ MAX_CARD_PORTS) + 1
        End If
      End If
      Return iRet
    End Function

    ''' <summary>
    ''' Formats a one-based card and port, so absolute port 25 becomes "( 2:2 )". A negative port
    ''' produces an empty string.
    ''' </summary>
    Public Shared Function GetPortString(AbsPort As Integer) As String
      Dim strBuilder As New StringBuilder()
      Try
        strBuilder = New StringBuilder(30)
        Dim iCard As Integer
        Dim iPort As Integer
        If AbsPort >= 0 Then
          iCard = GetCardNum(AbsPort)
          iPort = GetCardPort(AbsPort)
          If (iCard >= 0) And (iPort >= 0) Then
            strBuilder.Append("( ")
            strBuilder.Append(CStr(iCard + 1))
            strBuilder.Append(":")
            strBuilder.Append(CStr(iPort + 1))
            strBuilder.Append(" )")
          End If
        End If
        Return strBuilder.ToString()
      Catch ex As Exception
        Return ""
      End Try
    End Function

    ''' <summary>
    ''' Dispatches to the builder for each type. A type without a builder returns False, which makes
    ''' InitCardInfo return False.
    ''' </summary>
    Private Function AddCardItem(DevType As DeviceEnums.DeviceTypes, CardType As CardTypes) As Boolean
      Try
        Dim blnRet As Boolean = False
        Select Case CardType
          Case CardTypes.StationTB
            blnRet = AddStationTB(DevType)
          Case CardTypes.StationOW
            blnRet = AddStationOW(DevType)
          Case CardTypes.StationSuper
            blnRet = AddStationSuper(DevType)
          Case CardTypes.StationHalf25V
            blnRet = AddStationHalf25V(DevType)
          Case CardTypes.StationFull25V
            blnRet = AddStationFull25V(DevType)
          Case Else
            blnRet = False
        End Select
        Return blnRet
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function


    ''' <summary>
    ''' Builds a card where all 24 ports are stations and all of them are talkback.
    ''' </summary>
    Private Function AddStationTB(DevType As DeviceEnums.DeviceTypes) As Boolean
      Try
        Dim objItem As New CardItem
        objItem.CardType = VCSDeviceInfo.CardTypes.StationTB
        objItem.TypeID = "TCM" 'Talkback Trunk Card
        objItem.Description = "Talkback Station Card"
        objItem.NumStations = VCSCardInfo.MAX_CARD_PORTS
        objItem.HasGroups = True
        objItem.IsTalkback = True
        objItem.IsSupervised = False
        objItem.NumTalkback = objItem.NumStations
        ' Throws if the type is already in the dictionary. The exception is caught below, so the
        ' method returns False.
        m_Cards.Add(objItem.CardType, objItem)
        Return True
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Sets NumTalkback to 0 and IsTalkback to False, so HasTalkbackCards ignores this card even
    ''' though it has 24 stations.
    ''' </summary>
    Private Function AddStationOW(DevType As DeviceEnums.DeviceTypes) As Boolean
      Try
        Dim objItem As New CardItem
        objItem.CardType = VCSDeviceInfo.CardTypes.StationOW
        objItem.TypeID = "STX" 'One-Way Paging Card
        objItem.Description = "One-Way Paging Card"
        objItem.NumStations = VCSCardInfo.MAX_CARD_PORTS
        objItem.HasGroups = True
        objItem.IsTalkback = False
        objItem.IsSupervised = False
        objItem.NumTalkback = 0
        m_Cards.Add(objItem.CardType, objItem)
        Return True
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Uses the same port counts as the TCM card. The only difference is that IsSupervised is True.
    ''' </summary>
    Private Function AddStationSuper(DevType As DeviceEnums.DeviceTypes) As Boolean
      Try
        Dim objItem As New CardItem
        objItem.CardType = VCSDeviceInfo.CardTypes.StationSuper
        objItem.TypeID = "TCS" 'Talkback Supervised Station card
        objItem.Description = "Supervised Station Card"
        objItem.NumStations = VCSCardInfo.MAX_CARD_PORTS
        objItem.HasGroups = True
        objItem.IsTalkback = True
        objItem.IsSupervised = True
        objItem.NumTalkback = objItem.NumStations
        m_Cards.Add(objItem.CardType, objItem)
        Return True
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function

    ''' <summary>
    ''' NumStations is one more than NumTalkback. The card still counts for both HasStationCards and
    ''' HasTalkbackCards.
    ''' </summary>
    Private Function AddStationHalf25V(DevType As DeviceEnums.DeviceTypes) As Boolean
      Try
        Dim objItem As New CardItem
        objItem.CardType = VCSDeviceInfo.CardTypes.StationHalf25V
        objItem.TypeID = "TCM12" 'TCM - 12 point 25 volt Talkback Station Card
        objItem.Description = "12 Point 25 Volt Station Card"
        objItem.NumStations = 13 'But XP 13 (0-12)
        objItem.HasGroups = True
        objItem.IsTalkback = True
        objItem.IsSupervised = False
        objItem.NumTalkback = 12  '0-11 plus XP
        m_Cards.Add(objItem.CardType, objItem)
        Return True
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Uses the same settings as the TCM card: 24 stations, all talkback, not supervised.
    ''' </summary>
    Private Function AddStationFull25V(DevType As DeviceEnums.DeviceTypes) As Boolean
      Try
        Dim objItem As New CardItem
        objItem.CardType = VCSDeviceInfo.CardTypes.StationFull25V
        objItem.TypeID = "TCM24" '25 volt TB Trunk
        objItem.Description = "24 Point 25 Volt Station Card"
        objItem.NumStations = VCSCardInfo.MAX_CARD_PORTS
        objItem.HasGroups = True
        objItem.IsTalkback = True
        objItem.IsSupervised = False
        objItem.NumTalkback = objItem.NumStations
        m_Cards.Add(objItem.CardType, objItem)
        Return True
      Catch ex As Exception
        Trace.WriteLine(ex.ToString())
        Return False
      End Try
    End Function

  End Class
End Namespace
