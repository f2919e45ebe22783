' Represents one scenario with its id, description, a Stateful flag and a list of dbScenarioEntry
' items, which the constructor creates empty. ToString supplies the text used when the object is
' shown as a string, falling back to the id when there is no description.
Namespace DataItemsLSS
Public Class dbScenario

    Private _MacNum As String = ""
    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property

    Private _ScenarioID As Integer = 0
    Public Property ScenarioID() As Integer
        Get
            Return _ScenarioID
        End Get
        Set(ByVal value As Integer)
            _ScenarioID = value
        End Set
    End Property
    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _Stateful As Boolean = False
    Public Property Stateful() As Boolean
        Get
            Return _Stateful
        End Get
        Set(ByVal value As Boolean)
            _Stateful = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the list reference it is given, so a caller that keeps that list sees
    ''' later changes. A Nothing assigned here replaces the empty list made in New.
    ''' </summary>
    Private _ScenarioEntrys As Generic.List(Of dbScenarioEntry) = Nothing
    Public Property ScenarioEntrys() As Generic.List(Of dbScenarioEntry)
        Get
            Return _ScenarioEntrys
        End Get
        Set(ByVal value As Generic.List(Of dbScenarioEntry))
            _ScenarioEntrys = value
        End Set
    End Property

    Public Sub New()
        Try
            _ScenarioEntrys = New Generic.List(Of dbScenarioEntry)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Both Nothing and empty text take the fallback. With ScenarioID 7 and Description "", the
    ''' result is "Scenario 7". Description "Main" returns "Main", and text of only spaces counts as
    ''' a description.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            If _Description Is Nothing Then
                Return "Scenario " & ScenarioID
            ElseIf _Description.Length = 0 Then
                Return "Scenario " & ScenarioID
            Else
                Return _Description
            End If
        Catch ex As Exception
            Return _Description
        End Try
    End Function
End Class
End Namespace
