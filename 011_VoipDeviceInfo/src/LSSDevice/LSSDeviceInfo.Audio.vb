Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Enumerations"

    'enumeration for control destination types
    Public Enum LSSCtrlFunctions

        '@LSS_CtrlFunctions:INT - control functions
        'None = 0@Leave Active
        None = 0
        'ACUPrimary = 1@ACU Primary
        ACUPrimary = 1
        'ACUBackup = 2@ACU Backup
        ACUBackup = 2
        'LOC = 3@LOC
        LOC = 3

    End Enum

    'enumeration for pulsed audio modes
    Public Enum LSSAudioRepeatModes

        '@LSS_AudioRepeatModes:INT - audio repeat modes
        'NoRepeat = 0@Do Not Repeat
        NoRepeat = 0
        'RepeatMins = 1@Repeat Every XX Minutes
        RepeatMins = 1
        'RepeatNum = 2@Repeat XX Times
        RepeatNum = 2
        'Indefinite = 3@Repeat Indefinitely
        Indefinite = 3

    End Enum

    'enumeration for audio file source
    Public Enum LSSAudioInputTypes

        '@LSS_AudioInputTypes:INT - audio input types
        'Inactive = 0@Inactive
        Inactive = 0
        'BGM = 1@BGM
        BGM = 1
        'NonEmergency = 2@Non-Emergency
        NonEmergency = 2
        'Emergency = 3@Emergency
        Emergency = 3

    End Enum

    'enumeration for deactivation modes
    Public Enum LSSDeactiveModes

        '@LSS_DeactivateModes:INT - deactivation modes
        'None = 0@None
        None = 0
        'TrackScenario = 1@Track Activate Scenario
        TrackScenario = 1
        'SeparateScenario = 2@Separate Scenario
        SeparateScenario = 2
        'Pulsed = 3@Pulsed
        Pulsed = 3

    End Enum

#End Region

End Module

End Namespace
