Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Enumerations"

    'enumeration for relay mode
    Public Enum LSSRelayModes

        '@LSS_RelayModes:INT - relay modes
        'Inactive = 0@Inactive
        Inactive = 0
        'Independent = 1@Independent
        Independent = 1
        'AudioGroup = 2@Audio Group
        AudioGroup = 2

    End Enum
#End Region

End Module

End Namespace
