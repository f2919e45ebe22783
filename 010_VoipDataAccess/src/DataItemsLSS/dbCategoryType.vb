' Pairs a category type code with its description text.
Namespace DataItemsLSS
    Public Class dbCategoryType

        Public Property CategoryType As Integer = 0
        Public Property Description As String = ""

    End Class
End Namespace
