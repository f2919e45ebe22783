' Pairs a table or view name with a field name.
Option Explicit On
Option Strict On
Option Compare Binary

Namespace DataSupport
    Friend Class TableFieldItem
        Public Property TableName As String = ""
        Public Property FieldName As String = ""

        ' identifies a field in a table/view
        Public Sub New(ByVal Table As String, ByVal Field As String)
            ' Sets the auto-property backing fields directly.
            _TableName = Table
            _FieldName = Field
        End Sub

    End Class
End Namespace
