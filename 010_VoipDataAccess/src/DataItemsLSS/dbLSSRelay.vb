' Extends dbLSSResource with relay settings. Each relay object carries the inherited MacNum,
' AccessoryNum, ResourceIndex, DialCode and Description, plus the integer and boolean fields
' below, which default to zero or False.
Namespace DataItemsLSS
Public Class dbLSSRelay
    Inherits dbLSSResource

    Private _RelayMode As Integer = 0
    Public Property RelayMode() As Integer
        Get
            Return _RelayMode
        End Get
        Set(ByVal value As Integer)
            _RelayMode = value
        End Set
    End Property

    ''' <summary>
    ''' The activation and off scenario ids are separate integers that default to 0. Nothing here
    ''' checks that either one matches an existing dbScenario.ScenarioID.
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

    ''' <summary>
    ''' Any integer is accepted here, including zero or a negative value, and no unit conversion is
    ''' done.
    ''' </summary>
    Private _PulseSecs As Integer = 0
    Public Property PulseSecs() As Integer
        Get
            Return _PulseSecs
        End Get
        Set(ByVal value As Integer)
            _PulseSecs = value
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
