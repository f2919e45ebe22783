' Holds one device's features as a dictionary keyed by feature type. The Add overloads build a
' FeatureItem entry from a flag, an integer or a string. Reads go through the indexer, AllItems,
' Supports and the string parsers GetFeatRangeInfo and GetFeatStringList, which split an item's
' FeatString on commas. Once Locked is set, Add, Clear and Remove of an existing key throw
' FeatureSetLockedException, and the indexer and AllItems hand out clones so stored items cannot
' be changed through them. Clone copies items and extra definitions deeply and carries the lock
' over last.
Imports System.Text.RegularExpressions
Public Class FeatureSet
   Implements ICloneable
   'This contains the Key=FeatureType, value=FeatureItem pairs
   Private m_Items As Dictionary(Of DeviceEnums.FeatureTypes, FeatureItem) = Nothing
   Public Sub New()
      Me.New(String.Empty)
   End Sub
   ''' <summary>
   ''' A null or whitespace Mac leaves MacNum at its empty default.
   ''' </summary>
   Public Sub New(Mac As String)
      m_Items = New Dictionary(Of DeviceEnums.FeatureTypes, FeatureItem)
      If (Not String.IsNullOrWhiteSpace(Mac)) Then
         _MacNum = Mac
      End If
   End Sub
   Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
   End Function
   Public Function Clone() As FeatureSet
      ' Items are added one by one through Add, so the copy must stay unlocked until they are all
      ' in.
      Dim f As New FeatureSet(Me.MacNum)
      If (m_Items IsNot Nothing) Then
         For Each item As FeatureItem In m_Items.Values
            f.Add(item.Clone)
         Next
      End If

      ' ExtraDefs is only copied when set; a null list stays null in the clone rather than
      ' becoming empty.
      If (Me.ExtraDefs IsNot Nothing) Then
         f.ExtraDefs = New List(Of FeatureDef)
         For Each edef As FeatureDef In Me.ExtraDefs
            f.ExtraDefs.Add(edef.Clone)
         Next
      End If

      ' The lock is copied last because Add on a locked set throws, which would stop the item copy
      ' above.
      f.Locked = Me.Locked

      Return f
   End Function
   Private _Locked As Boolean = False
   Public Property Locked() As Boolean
      Get
         Return _Locked
      End Get
      Set(value As Boolean)
         _Locked = value
      End Set
   End Property
   Private _MacNum As String = String.Empty
   Public ReadOnly Property MacNum As String
      Get
         Return _MacNum
      End Get
   End Property
   Public Property ExtraDefs As List(Of FeatureDef) = Nothing
   ''' <summary>
   ''' Returns a new list each call; when locked the items are clones, so edits to them never reach
   ''' the stored entries.
   ''' </summary>
   Public ReadOnly Property AllItems() As List(Of FeatureItem)
      Get
         Dim l As New List(Of FeatureItem)
         For Each item As FeatureItem In m_Items.Values
            If (Locked) Then
               l.Add(item.Clone)
            Else
               l.Add(item)
            End If
         Next
         Return l
      End Get
   End Property
   Public ReadOnly Property AllTypes() As List(Of DeviceEnums.FeatureTypes)
      Get
         Return m_Items.Keys.ToList
      End Get
   End Property
   Public ReadOnly Property Count() As Integer
      Get
         Return m_Items.Count
      End Get
   End Property
   ''' <summary>
   ''' Throws KeyNotFoundException for a type that was never added, so callers that are not sure
   ''' should check Contains first.
   ''' </summary>
   Default Public ReadOnly Property Item(FeatType As DeviceEnums.FeatureTypes) As FeatureItem
      Get
         If (Me.Locked) Then
            Return m_Items(FeatType).Clone
         End If
         Return m_Items(FeatType)
      End Get
   End Property
   ''' <summary>
   ''' Types added with FeatState False, and any Unknown entry, are left out of the result.
   ''' </summary>
   Public ReadOnly Property SupportedTypes() As HashSet(Of DeviceEnums.FeatureTypes)
      Get
         Dim l As New HashSet(Of DeviceEnums.FeatureTypes)
         For Each item As FeatureItem In m_Items.Values
            If (item.FeatState AndAlso item.FeatType <> DeviceEnums.FeatureTypes.Unknown) Then
               l.Add(item.FeatType)
            End If
         Next
         Return l
      End Get
   End Property
   ''' <summary>
   ''' Each feature type can be stored once; adding a type already present makes Dictionary.Add
   ''' throw ArgumentException.
   ''' </summary>
   Public Sub Add(Item As FeatureItem)
      If (Locked) Then Throw New FeatureSetLockedException
      m_Items.Add(Item.FeatType, Item)
   End Sub
   ''' <summary>
   ''' A bare type is taken as supported with data 1.
   ''' </summary>
   Public Sub Add(FeatType As DeviceEnums.FeatureTypes)
      Dim FItem As New FeatureItem(FeatType)
      FItem.FeatData = 1
      FItem.FeatString = String.Empty
      FItem.FeatState = True
      Add(FItem)
   End Sub
   Public Sub Add(FeatType As DeviceEnums.FeatureTypes, FeatData As Integer)
      Dim FItem As New FeatureItem(FeatType)
      FItem.FeatData = FeatData
      FItem.FeatString = String.Empty
      FItem.FeatState = True
      Add(FItem)
   End Sub
   Public Sub Add(FeatType As DeviceEnums.FeatureTypes, FeatData As Integer, FeatState As Boolean)
      Dim FItem As New FeatureItem(FeatType)
      FItem.FeatData = FeatData
      FItem.FeatString = String.Empty
      FItem.FeatState = FeatState
      Add(FItem)
   End Sub
   ''' <summary>
   ''' Support follows the string: "1,5" is stored as supported, while null, empty or whitespace is
   ''' stored as an empty string with FeatState False.
   ''' </summary>
   Public Sub Add(FeatType As DeviceEnums.FeatureTypes, FeatString As String)
      Dim FItem As New FeatureItem(FeatType)
      FItem.FeatData = 0
      If (String.IsNullOrWhiteSpace(FeatString)) Then
         FItem.FeatString = String.Empty
         FItem.FeatState = False
      Else
         FItem.FeatString = FeatString
         FItem.FeatState = True
      End If
      Add(FItem)
   End Sub
   ''' <summary>
   ''' Unlike the overload above, the caller's flag wins, so a blank string can still be marked
   ''' supported.
   ''' </summary>
   Public Sub Add(FeatType As DeviceEnums.FeatureTypes, FeatString As String, FeatState As Boolean)
      Dim FItem As New FeatureItem(FeatType)
      FItem.FeatData = 0
      If (String.IsNullOrWhiteSpace(FeatString)) Then
         FItem.FeatString = String.Empty
      Else
         FItem.FeatString = FeatString
      End If
      FItem.FeatState = FeatState
      Add(FItem)
   End Sub
   Public Sub Clear()
      If (Locked) Then Throw New FeatureSetLockedException
      m_Items.Clear()
   End Sub
   Public Function Contains(FeatType As DeviceEnums.FeatureTypes) As Boolean
      Return m_Items.ContainsKey(FeatType)
   End Function
   ''' <summary>
   ''' Reads the FeatString of a supported item as "min,max", for example " 5, 10 " gives 5 to 10,
   ''' and returns Nothing for a missing or unsupported item, a blank string, other than two parts,
   ''' a non-integer part or min above max.
   ''' </summary>
   Public Function GetFeatRangeInfo(FeatType As DeviceEnums.FeatureTypes) As RangeInfo
      Dim RInfo As RangeInfo = Nothing
      Try
         If (m_Items.ContainsKey(FeatType) AndAlso m_Items(FeatType).FeatState) Then
            Dim S As String = Me(FeatType).FeatString
            If (Not String.IsNullOrWhiteSpace(S)) Then
               S = Trim(S)
               Dim StrAry() As String = Split(S, ",")
               If (StrAry IsNot Nothing AndAlso StrAry.Length = 2) Then
                  ' Each part, once trimmed, must be an optional minus sign followed by digits
                  ' only, so "1.5" or "+3" stop the loop with no result.
                  Dim ReMatchNum As New Regex("\A[-]?[0-9]+\z")
                  Dim I As Integer = 0
                  Dim V1 As Integer
                  Dim V2 As Integer
                  Dim Tmp As String
                  Do
                     Tmp = Trim(StrAry(I))
                     If (ReMatchNum.Match(Tmp).Success) Then
                        If (I = 0) Then
                           V1 = CInt(Tmp)
                        Else
                           V2 = CInt(Tmp)
                           ' "10,5" fails this check and leaves RInfo as Nothing.
                           If (V1 <= V2) Then
                              Dim NRange As New RangeInfo(V1, V2)
                              If (NRange.ValidRange) Then
                                 RInfo = NRange
                              End If
                           End If
                        End If
                     Else
                        'A bad value was found.
                        Exit Do
                     End If
                     I = I + 1
                  Loop While I <= 1
               End If
            End If
         End If
      Catch ex As Exception
         ' A digit run too large for Integer makes CInt throw; the error is traced and Nothing is
         ' returned.
         Trace.WriteLine(ex.ToString)
      End Try
      Return RInfo
   End Function
   Public Function GetFeatStringList(FeatType As DeviceEnums.FeatureTypes) As List(Of String)
      Return GetFeatStringList(FeatType, False)
   End Function
   ''' <summary>
   ''' Splits FeatString on commas and trims each part; "a, ,b" gives a, empty, b, or just a and b
   ''' when DiscardBlanks is True. The item's FeatState is not checked, and a missing type or blank
   ''' string gives an empty list.
   ''' </summary>
   Public Function GetFeatStringList(FeatType As DeviceEnums.FeatureTypes, DiscardBlanks As Boolean) As List(Of String)
      Dim L As New List(Of String)
      If (m_Items.ContainsKey(FeatType)) Then
         Dim TmpS As String = Me(FeatType).FeatString
         If (Not String.IsNullOrWhiteSpace(TmpS)) Then
            TmpS = Trim(TmpS)
            Dim StrAry As String() = Split(TmpS, ",")
            If (StrAry IsNot Nothing AndAlso StrAry.Length > 0) Then
               For Each S As String In StrAry
                  If (String.IsNullOrWhiteSpace(S)) Then
                     If (Not DiscardBlanks) Then
                        L.Add(String.Empty)
                     End If
                  Else
                     L.Add(Trim(S))
                  End If
               Next
            End If
         End If
      End If
      Return L
   End Function
   ''' <summary>
   ''' A missing type gives an empty set; otherwise the parsing is left to
   ''' EnumSupport.StringListToValues.
   ''' </summary>
   Public Function GetFeatStringValues(FeatType As DeviceEnums.FeatureTypes) As HashSet(Of Integer)
      If (Not m_Items.ContainsKey(FeatType)) Then
         Return New HashSet(Of Integer)
      End If
      Return EnumSupport.StringListToValues(Me(FeatType).FeatString)
   End Function
   ''' <summary>
   ''' When locked, removing a type that is not present just returns False instead of throwing.
   ''' </summary>
   Public Function Remove(FeatType As DeviceEnums.FeatureTypes) As Boolean
      If (Locked) Then
         If (m_Items.ContainsKey(FeatType)) Then
            Throw New FeatureSetLockedException
         Else
            Return False
         End If
      End If
      Return m_Items.Remove(FeatType)
   End Function
   ''' <summary>
   ''' A type that was never added reads as unsupported rather than throwing.
   ''' </summary>
   Public Function Supports(FeatType As DeviceEnums.FeatureTypes) As Boolean
      If (m_Items.ContainsKey(FeatType)) Then
         Return m_Items(FeatType).FeatState
      End If
      Return False
   End Function
   ''' <summary>
   ''' A null list or one with no supported entry gives False.
   ''' </summary>
   Public Function SupportsAny(FeatTypes As List(Of DeviceEnums.FeatureTypes)) As Boolean
      If (FeatTypes IsNot Nothing) Then
         For Each ft As DeviceEnums.FeatureTypes In FeatTypes
            If (m_Items.ContainsKey(ft)) Then
               If (m_Items(ft).FeatState = True) Then
                  Return True
               End If
            End If
         Next
      End If
      Return False
   End Function
End Class
