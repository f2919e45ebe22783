''' <summary>
''' Holds one feature of one device model. The fields are value types or String, which is immutable,
''' so a MemberwiseClone copy shares no changeable state.
''' </summary>
Public Class FeatureItem
   Implements ICloneable
   'This class exists to hold the state of a particular feature/function supported or not supported by a device model.
   'In some cases, a class instance of this will contain a string value that relates to the feature, such as a 
   'list of serial numbers, or tone settings.
   Private _FeatType As DeviceEnums.FeatureTypes = DeviceEnums.FeatureTypes.Unknown
   Public ReadOnly Property FeatType() As DeviceEnums.FeatureTypes
      Get
         Return _FeatType
      End Get
   End Property
   Public Property FeatState() As Boolean = False
   Public Property FeatData() As Integer = 0
   Public Property FeatString() As String = String.Empty
   ''' <summary>
   ''' The type is fixed at construction because FeatureSet uses it as the dictionary key.
   ''' </summary>
   Public Sub New(fType As DeviceEnums.FeatureTypes)
      _FeatType = fType
   End Sub
   Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
   End Function
   Public Function Clone() As FeatureItem
      Return DirectCast(MemberwiseClone(), FeatureItem)
   End Function
End Class
