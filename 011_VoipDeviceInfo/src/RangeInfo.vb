''' <summary>
''' Holds an inclusive integer range, used by FeatureSet.GetFeatRangeInfo. If the minimum passed in
''' is above the maximum, both bounds stay 0 and ValidRange is False.
''' </summary>
Public Class RangeInfo
   Private _MinValue As Integer
   Public ReadOnly Property MinValue() As Integer
      Get
         Return _MinValue
      End Get
   End Property
   Private _MaxValue As Integer
   Public ReadOnly Property MaxValue() As Integer
      Get
         Return _MaxValue
      End Get
   End Property
   Private _ValidRange As Boolean
   Public ReadOnly Property ValidRange() As Boolean
      Get
         Return _ValidRange
      End Get
   End Property
   Public Sub New(MinVal As Integer, MaxVal As Integer)
      If (MinVal <= MaxVal) Then
         _MinValue = MinVal
         _MaxValue = MaxVal
         _ValidRange = True
      End If
   End Sub
   ''' <summary>
   ''' Both bounds count as inside, so (5,10) accepts 5 and 10; an invalid range accepts nothing.
   ''' </summary>
   Public Function InRange(value As Integer) As Boolean
      If (ValidRange AndAlso value >= MinValue And value <= MaxValue) Then
         Return True
      End If
      Return False
   End Function
End Class
