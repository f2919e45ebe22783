' Describes one parameter within a numbered parameter set: its index, type text, description and
' integer bounds, plus a list of dbParamEnum choices. dbScenarioDefinition keeps these objects in
' its ParamDefinitions list. The EnumSet field here has the same name and type as the one on
' dbParamEnum, but nothing here fills ParamEnums by matching it.
Namespace DataItemsLSS
Public Class dbParamDefinition
    Private _ParamSet As Integer = 0
    Public Property ParamSet() As Integer
        Get
            Return _ParamSet
        End Get
        Set(ByVal value As Integer)
            _ParamSet = value
        End Set
    End Property

    Private _ParamIndex As Integer = 0
    Public Property ParamIndex() As Integer
        Get
            Return _ParamIndex
        End Get
        Set(ByVal value As Integer)
            _ParamIndex = value
        End Set
    End Property
    Private _ParamType As String = ""
    Public Property ParamType() As String
        Get
            Return _ParamType
        End Get
        Set(ByVal value As String)
            _ParamType = value
        End Set
    End Property
    Private _ParamDescription As String = ""
    Public Property ParamDescription() As String
        Get
            Return _ParamDescription
        End Get
        Set(ByVal value As String)
            _ParamDescription = value
        End Set
    End Property
    ''' <summary>
    ''' Min and max are stored as given, and nothing enforces ParamMinVal &lt;= ParamMaxVal. Both
    ''' default to 0, so the range is exactly 0 until they are set.
    ''' </summary>
    Private _ParamMinVal As Integer = 0
    Public Property ParamMinVal() As Integer
        Get
            Return _ParamMinVal
        End Get
        Set(ByVal value As Integer)
            _ParamMinVal = value
        End Set
    End Property
    Private _ParamMaxVal As Integer = 0
    Public Property ParamMaxVal() As Integer
        Get
            Return _ParamMaxVal
        End Get
        Set(ByVal value As Integer)
            _ParamMaxVal = value
        End Set
    End Property
    Private _EnumSet As Integer = 0
    Public Property EnumSet() As Integer
        Get
            Return _EnumSet
        End Get
        Set(ByVal value As Integer)
            _EnumSet = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing here but is replaced by an empty list in New, because field initializers
    ''' run before the constructor body. Assigning Nothing through the setter afterwards brings
    ''' Nothing back, so readers should expect it.
    ''' </summary>
    Private _ParamEnums As Generic.List(Of dbParamEnum) = Nothing
    Public Property ParamEnums() As Generic.List(Of dbParamEnum)
        Get
            Return _ParamEnums
        End Get
        Set(ByVal value As Generic.List(Of dbParamEnum))
            _ParamEnums = value
        End Set
    End Property
    Public Sub New()
        Try
            _ParamEnums = New Generic.List(Of dbParamEnum)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
End Namespace
