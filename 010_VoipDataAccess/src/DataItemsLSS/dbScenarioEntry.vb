' Describes one entry of a scenario: the owning MacNum and scenario number, its EntryIndex, an
' entry type, the source dial code and ItemMac. It also holds an Invert flag and the operator and
' order that link it to the next entry. Its list of dbScenarioParam values is created empty in
' New, and dbScenario keeps these entries in ScenarioEntrys.
Namespace DataItemsLSS
Public Class dbScenarioEntry
    Private _MacNum As String = ""
    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property

    Private _Scenario As Integer = 0
    Public Property Scenario() As Integer
        Get
            Return _Scenario
        End Get
        Set(ByVal value As Integer)
            _Scenario = value
        End Set
    End Property

    Private _EntryIndex As Integer = 0
    Public Property EntryIndex() As Integer
        Get
            Return _EntryIndex
        End Get
        Set(ByVal value As Integer)
            _EntryIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Invert only records a flag, and no logic in this class applies it.
    ''' </summary>
    Private _Invert As Boolean = False
    Public Property Invert() As Boolean
        Get
            Return _Invert
        End Get
        Set(ByVal value As Boolean)
            _Invert = value
        End Set
    End Property
    Private _ScenarioEntryType As Integer = 0
    Public Property ScenarioEntryType() As Integer
        Get
            Return _ScenarioEntryType
        End Get
        Set(ByVal value As Integer)
            _ScenarioEntryType = value
        End Set
    End Property
    Private _SourceDialCode As String = ""
    Public Property SourceDialCode() As String
        Get
            Return _SourceDialCode
        End Get
        Set(ByVal value As String)
            _SourceDialCode = value
        End Set
    End Property
    Private _ItemMac As String = ""
    Public Property ItemMac() As String
        Get
            Return _ItemMac
        End Get
        Set(ByVal value As String)
            _ItemMac = value
        End Set
    End Property
    ''' <summary>
    ''' The operator is free text and NextEntryOrder is a plain integer. Nothing here validates the
    ''' operator or checks that the order points at an existing entry.
    ''' </summary>
    Private _NextEntryOperator As String = ""
    Public Property NextEntryOperator() As String
        Get
            Return _NextEntryOperator
        End Get
        Set(ByVal value As String)
            _NextEntryOperator = value
        End Set
    End Property
    Private _NextEntryOrder As Integer = 0
    ''' <summary>
    ''' The only Overridable member among these classes, so a derived class may change how the order
    ''' is read or stored.
    ''' </summary>
    Public Overridable Property NextEntryOrder() As Integer
        Get
            Return _NextEntryOrder
        End Get
        Set(ByVal value As Integer)
            _NextEntryOrder = value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing passed to the setter replaces the list created in New, so code that iterates
    ''' ScenarioParams should allow for it.
    ''' </summary>
    Private _ScenarioParams As Generic.List(Of dbScenarioParam) = Nothing
    Public Property ScenarioParams() As Generic.List(Of dbScenarioParam)
        Get
            Return _ScenarioParams
        End Get
        Set(ByVal value As Generic.List(Of dbScenarioParam))
            _ScenarioParams = value
        End Set
    End Property

    Public Sub New()
        Try
            _ScenarioParams = New Generic.List(Of dbScenarioParam)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
End Namespace
