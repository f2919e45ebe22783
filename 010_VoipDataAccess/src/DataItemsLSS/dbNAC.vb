' Adds to dbLSSResource the settings of a dbNAC item: two integer codes, a pattern, audible and
' visual flags, and scenario links. The three scenario fields repeat, by name and type, the ones
' declared on dbLSSRelay rather than living in the shared base. Code holding only a dbLSSResource
' reference must cast to reach them.
Namespace DataItemsLSS
Public Class dbNAC
    Inherits dbLSSResource
    Private _SyncProtocol As Integer = 0
    Public Property SyncProtocol() As Integer
        Get
            Return _SyncProtocol
        End Get
        Set(ByVal value As Integer)
            _SyncProtocol = value
        End Set
    End Property


    Private _Pattern As Integer = 0
    Public Property Pattern() As Integer
        Get
            Return _Pattern
        End Get
        Set(ByVal value As Integer)
            _Pattern = value
        End Set
    End Property
    ''' <summary>
    ''' The audible and visual flags are independent, so both can be True or both False. Neither
    ''' setter changes the other flag or ControlMode.
    ''' </summary>
    Private _AudibleDevices As Boolean = False
    Public Property AudibleDevices() As Boolean
        Get
            Return _AudibleDevices
        End Get
        Set(ByVal value As Boolean)
            _AudibleDevices = value
        End Set
    End Property

    Private _VisualDevices As Boolean = False
    Public Property VisualDevices() As Boolean
        Get
            Return _VisualDevices
        End Get
        Set(ByVal value As Boolean)
            _VisualDevices = value
        End Set
    End Property

    Private _ControlMode As Integer = 0
    Public Property ControlMode() As Integer
        Get
            Return _ControlMode
        End Get
        Set(ByVal value As Integer)
            _ControlMode = value
        End Set
    End Property

    ''' <summary>
    ''' Scenario ids default to 0 and are not checked against any dbScenario.
    ''' </summary>
    Private _ActivateScenarioID As Integer = 0
    Public Property ActivateScenarioID() As Integer
        Get
            Return _ActivateScenarioID
        End Get
        Set(ByVal value As Integer)
            _ActivateScenarioID = value
        End Set
    End Property

    Private _TrackScenario As Boolean = False
    Public Property TrackScenario() As Boolean
        Get
            Return _TrackScenario
        End Get
        Set(ByVal value As Boolean)
            _TrackScenario = value
        End Set
    End Property

    Private _OffScenarioID As Integer = 0
    Public Property OffScenarioID() As Integer
        Get
            Return _OffScenarioID
        End Get
        Set(ByVal value As Integer)
            _OffScenarioID = value
        End Set
    End Property
End Class
End Namespace
