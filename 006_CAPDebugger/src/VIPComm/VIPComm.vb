' Groups enumerations for beacon transport and sender role, and for VIP message types and
' parameters; members number from zero.
Namespace VIPComm
#Region "Enumerations"
    Friend Enum BeaconCommTypes
        Broadcast
        Multicast
    End Enum
    Friend Enum VIP_MSG_PARAMS
        Undefined
        DebugIP
    End Enum
    Friend Enum VIP_MSG_TYPES
        Undefined
        SetDebugIP
    End Enum
    Friend Enum BeaconMsgTypes
        VIPDevice
        VIPTool
    End Enum
#End Region
End Namespace
