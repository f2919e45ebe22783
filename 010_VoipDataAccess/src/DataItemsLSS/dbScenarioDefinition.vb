' Collects the descriptive fields for one scenario id: names, an accessory type, category data,
' mode requirement values, two flags and a parameter set number. It also holds a list of
' dbParamDefinition records, which New creates empty. ParameterSet here and ParamSet on
' dbParamDefinition are both integers, but nothing here fills or filters the list by that number,
' so callers decide what goes in.
Namespace DataItemsLSS
Public Class dbScenarioDefinition
    Private _ScenarioID As Integer = 0
    Public Property ScenarioID() As Integer
        Get
            Return _ScenarioID
        End Get
        Set(ByVal value As Integer)
            _ScenarioID = value
        End Set
    End Property
    ''' <summary>
    ''' BoxName and DialCodeTable are free text, and nothing checks them against any table or name
    ''' list.
    ''' </summary>
    Private _BoxName As String = ""
    Public Property BoxName() As String
        Get
            Return _BoxName
        End Get
        Set(ByVal value As String)
            _BoxName = value
        End Set
    End Property
    Private _AccessoryType As Integer = 0
    Public Property AccessoryType() As Integer
        Get
            Return _AccessoryType
        End Get
        Set(ByVal value As Integer)
            _AccessoryType = value
        End Set
    End Property
    Private _DialCodeTable As String = ""
    Public Property DialCodeTable() As String
        Get
            Return _DialCodeTable
        End Get
        Set(ByVal value As String)
            _DialCodeTable = value
        End Set
    End Property
    Private _ResourceIndex As Integer = 0
    Public Property ResourceIndex() As Integer
        Get
            Return _ResourceIndex
        End Get
        Set(ByVal value As Integer)
            _ResourceIndex = value
        End Set
    End Property
    ''' <summary>
    ''' The integer in RequiredModeValue and the text in RequiredModeField are stored independently.
    ''' Nothing here resolves the text or compares the value.
    ''' </summary>
    Private _RequiredModeValue As Integer = 0
    Public Property RequiredModeValue() As Integer
        Get
            Return _RequiredModeValue
        End Get
        Set(ByVal value As Integer)
            _RequiredModeValue = value
        End Set
    End Property
    Private _RequiredModeField As String = ""
    Public Property RequiredModeField() As String
        Get
            Return _RequiredModeField
        End Get
        Set(ByVal value As String)
            _RequiredModeField = value
        End Set
    End Property
    ''' <summary>
    ''' Category and CategoryName are not kept in step, so setting one leaves the other unchanged.
    ''' </summary>
    Private _Category As Integer = 0
    Public Property Category() As Integer
        Get
            Return _Category
        End Get
        Set(ByVal value As Integer)
            _Category = value
        End Set
    End Property
    Private _CategoryName As String = ""
    Public Property CategoryName() As String
        Get
            Return _CategoryName
        End Get
        Set(ByVal value As String)
            _CategoryName = value
        End Set
    End Property
    ''' <summary>
    ''' A separate copy of the flag that dbScenario also has; changing one object does not update
    ''' the other.
    ''' </summary>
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
    ''' Keeps the spelling NetworkAddressible, and renaming it would break any caller that binds to
    ''' it by name.
    ''' </summary>
    Private _NetworkAddressible As Boolean = False
    Public Property NetworkAddressible() As Boolean
        Get
            Return _NetworkAddressible
        End Get
        Set(ByVal value As Boolean)
            _NetworkAddressible = value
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
    Private _ParameterSet As Integer = 0
    Public Property ParameterSet() As Integer
        Get
            Return _ParameterSet
        End Get
        Set(ByVal value As Integer)
            _ParameterSet = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing and is replaced by an empty list in New. If that allocation fails, the try
    ''' block only logs through Trace and leaves the field Nothing.
    ''' </summary>
    Private _ParamDefinitions As Generic.List(Of dbParamDefinition) = Nothing
    Public Property ParamDefinitions() As Generic.List(Of dbParamDefinition)
        Get
            Return _ParamDefinitions
        End Get
        Set(ByVal value As Generic.List(Of dbParamDefinition))
            _ParamDefinitions = value
        End Set
    End Property
    Public Sub New()
        Try
            _ParamDefinitions = New Generic.List(Of dbParamDefinition)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
End Namespace
