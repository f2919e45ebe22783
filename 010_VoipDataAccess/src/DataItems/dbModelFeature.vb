Namespace DataItems

   ''' <summary>
   ''' Specifies the features capabilities of a device model
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbModelFeature

      ''' <summary>
      ''' Matches dbModelInfo.ModelID of the model having this feature.
      ''' </summary>
      Property ModelID As Integer = 0
      Property FeatType As Integer = 0
      Property FeatData As Integer = 0
      Property FeatString As String = ""

   End Class
End Namespace
