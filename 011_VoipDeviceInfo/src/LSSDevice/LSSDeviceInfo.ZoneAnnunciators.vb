Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Enumerations"

    'enumeration for zone annunciator operating mode
    Public Enum LSSZoneAnnunModes

        '@LSS_ZoneAnnunModes:INT - zone annunciator operating modes
        'None = 0@Do Nothing
        None = 0
        'AudioGroup = 1@Audio Group
        AudioGroup = 1
        'Mimic = 2@Mimic
        Mimic = 2
        'ECSSilence = 3@ECS Silence
        ECSSilence = 3
        'Programmable = 4@Programmable
        Programmable = 4
        'Control = 5@Control
        Control = 5

    End Enum

    'enumeration for zone annunciator programmable operations
    Public Enum LSSZoneAnnunProgOps

        '@LSS_ZoneAnnunProgOps:INT - zone annunciator programmable operations
        'None = 0@Do Nothing
        None = 0
        'Momentary = 1@Momentary
        Momentary = 1
        'Toggle = 2@Toggle
        Toggle = 2
        'Launch = 3@Launch Scenario
        Launch = 3

    End Enum

    'enumeration for zone annunciator control keys
    Public Enum LSSZoneAnnunMimicKeys

        '@LSS_ZoneAnnunMimicKeys:INT - zone annunciator mimic buttons
        'None = 0@Do Nothing
        None = 0
        'AllCall = 1@All Call
        AllCall = 1
        'TroubleAck = 2@Trouble Ack
        TroubleAck = 2
        'LampTest = 3@Lamp Test
        LampTest = 3
        'CancelManualPage = 4@Cancel Manual Page
        CancelManualPage = 4
    End Enum

#End Region

End Module

End Namespace
