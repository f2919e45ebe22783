' Stores one integer parameter value, identified by MacNum, scenario number, scenario entry index
' and parameter index. dbScenarioEntry keeps these objects in its ScenarioParams list.
Namespace DataItemsLSS
Public Class dbScenarioParam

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

    Private _ScenarioEntryIndex As Integer = 0
    Public Property ScenarioEntryIndex() As Integer
        Get
            Return _ScenarioEntryIndex
        End Get
        Set(ByVal value As Integer)
            _ScenarioEntryIndex = value
        End Set
    End Property

    Private _ParameterIndex As Integer = 0
    Public Property ParameterIndex() As Integer
        Get
            Return _ParameterIndex
        End Get
        Set(ByVal value As Integer)
            _ParameterIndex = value
        End Set
    End Property

    ''' <summary>
    ''' ParameterValue is not checked against any dbParamDefinition bounds. A value outside
    ''' ParamMinVal to ParamMaxVal, such as 50 against a range of 0 to 10, is stored as it is.
    ''' </summary>
    Private _ParameterValue As Integer = 0
    Public Property ParameterValue() As Integer
        Get
            Return _ParameterValue
        End Get
        Set(ByVal value As Integer)
            _ParameterValue = value
        End Set
    End Property
End Class
End Namespace
