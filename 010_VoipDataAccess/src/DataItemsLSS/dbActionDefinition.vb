' Defines an action available for an accessory type, with its category, local-only and tracking
' flags, alternate deactivate support and parameter set.
Namespace DataItemsLSS
    Public Class dbActionDefinition

        Public Property ActionID As Integer = 0
        Public Property AccessoryType As Integer = 0
        Public Property Category As Integer = 0
        Public Property CategoryName As String = ""
        Public Property Description As String = ""
        Public Property LocalOnly As Boolean = False
        Public Property CanTrack As Boolean = False
        Public Property CanUseAltDeactivate As Boolean = False
        Public Property ParameterSet As Integer = 0
        Public Property ParamDefinitions As List(Of dbParamDefinition) = Nothing


        Public Sub New()
            Try
                ' Replaces the Nothing default with an empty list, so ParamDefinitions can be
                ' filled without a null check on any instance built through New.
                _ParamDefinitions = New List(Of dbParamDefinition)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Sub

    End Class
End Namespace
