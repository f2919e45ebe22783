Namespace DataItems

   ''' <summary>
   ''' Represents a category within the device model table
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbModelCategory

      ''' <summary>
      ''' Value that dbModelInfo.CategoryID uses to place a model in this category.
      ''' </summary>
      Property CategoryID As Integer = 0
      Property Description As String = ""
      Property SortOrder As Integer = 0

   End Class

End Namespace
