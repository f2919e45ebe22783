Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Class Constants"
    'constant for listing
    Public Const LSS_RESOURCE_DESC_LEN As Integer = 30

#End Region

#Region "Enumerations"
    'enumeration for accessory types
    Public Enum LSSAccessoryTypes

        '@LSS_AccessoryTypes:INT - accessory types
        'NONE = 0@Blank
        NONE = 0
        'UNKNOWN = 1@Unknown
        UNKNOWN = 1
        'VEM = 2@VEM
        VEM = 2
        'RGM = 3@RGM
        RGM = 3
        'ZIM16 = 4@ZIM16
        ZIM16 = 4
        'ZAM16 = 5@ZAM16
        ZAM16 = 5
        'NOM2 = 6@NOM2
        NOM2 = 6
        'ROM8 = 7@ROM8
        ROM8 = 7
        'AEM = 8@AEM
        AEM = 8

    End Enum

    'enumeration for resource types
    Public Enum LSSResourceTypes

        ''' <summary>
        ''' None is 0, the value an LSSResourceTypes variable holds before assignment, so an unset
        ''' resource reads as None rather than as any real resource type.
        ''' </summary>
        None = 0
        Input = 1
        Relay = 2
        AudioInput = 3
        AudioOutput = 4
        NAC = 5
        ZoneAnnunciator = 6

    End Enum
#End Region

End Module

End Namespace
