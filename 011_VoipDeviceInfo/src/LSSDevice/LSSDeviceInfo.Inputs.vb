Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Enumerations"

    'enumeration for input modes
    Public Enum LSSInputModes

        '@LSS_InputModes:INT - input modes
        'None = 0@None
        None = 0
        'General = 1@General
        General = 1
        'FireZone = 2@Fire Zone
        FireZone = 2
        'Trouble = 3@Trouble
        Trouble = 3
        'EvacAll = 4@Evacuate All
        EvacAll = 4

    End Enum
#End Region

#Region "Class Constants"

    ''' <summary>
    ''' Fire zone numbers span 1 to 9999, a four-digit field like the endpoint range; zero is
    ''' outside it.
    ''' </summary>
    Public Const LSS_FIREZONE_MIN As Integer = 1
    Public Const LSS_FIREZONE_MAX As Integer = 9999

#End Region

End Module

End Namespace
