Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Enumerations"

    'enumeration for nac mode
    Public Enum LSSNacModes

        '@LSS_NACModes:INT - nac modes
        'Inactive = 0@Inactive
        Inactive = 0
        'Independent = 1@Independent
        Independent = 1
        'AudioGroup = 2@Audio Group
        AudioGroup = 2

    End Enum

    'enumeration for nac pulse shapes
    Public Enum LSSNacPulsePatterns

        '@LSS_NACPulsePatterns:INT - nac pulse patterns
        'Steady = 0@Steady
        Steady = 0
        'March60 = 1@March 60
        March60 = 1
        'March120 = 2@March 120
        March120 = 2
        'StandardTemp = 3@Standard Temp - 4 Sec On, 3 Sec Off, 4 Sec On, 15 Sec Off
        StandardTemp = 3
        'CaliforniaTemp = 4@California Temp - 5 Sec On, 1 Sec Off for 10 sec, 15 sec off
        CaliforniaTemp = 4

    End Enum

    'enumeration for nac sync protocol
    Public Enum LSSNacSyncProtocols

        '@LSS_NACSyncProtocols:INT - nac sync protocols
        'Generic = 0@Generic
        Generic = 0
        'SystemSensor = 1@System Sensor
        SystemSensor = 1
        'Gentex = 2@Gentex
        Gentex = 2
        'Wheelock = 3@Wheelock
        Wheelock = 3
        'Potter = 4@Potter
        Potter = 4
    End Enum
#End Region

End Module

End Namespace
