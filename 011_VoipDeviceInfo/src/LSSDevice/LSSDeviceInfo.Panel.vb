Namespace LSSDevice
Partial Public Module LSSDeviceInfo

#Region "Enumerations"

    'enumeration for control panel input types
    Public Enum LSSPanelInterfaces

        '@LSS_PanelInterfaces:INT - panel interfaces
        'None = 0@None
        None = 0
        'Contacts = 1@Contacts
        Contacts = 1
        'Serial = 2@Serial
        Serial = 2
        'IPBased = 3@Ethernet
        IPBased = 3

    End Enum

    'enumeration for protocols
    Public Enum LSSPanelProtocols

        '@LSS_PanelProtocols:INT - text networking protocols
        'None = 0@Blank
        None = 0
        'OpenConnect = 1@OpenConnect
        OpenConnect = 1
        'Potter = 2@Sigma
        Potter = 2
    End Enum

#End Region

#Region "Class Constants"

    'default panel port
    Public Const DEF_LSS_PANEL_PORT As Integer = 8080

    'default serial format
    Public Const DEF_LSS_SERIAL_FORMAT As String = "9600,n,8,1"

    'default control priority
    Public Const DEF_LSS_CTRL_PRIORITY As Integer = 30

    'default control timeout
    Public Const DEF_LSS_CTRL_TIMEOUT As Integer = 30

    'constant for control requests limits
    Public Const LSS_CTRL_REQUEST_MIN As Integer = 1
    ''' <summary>
    ''' The limits are inclusive, and the control priority and timeout defaults of 30 both lie
    ''' within them.
    ''' </summary>
    Public Const LSS_CTRL_REQUEST_MAX As Integer = 90

    'relay pulse constants
    Public Const RELAY_PULSE_MIN As Integer = 1
    ''' <summary>
    ''' Pulse values are inclusive from 1 to 254; zero is outside the range.
    ''' </summary>
    Public Const RELAY_PULSE_MAX As Integer = 254

    'constants for event streaming and display
    Public Const DEF_LSS_STOP_STREAM As Boolean = True
    Public Const DEF_LSS_DISPLAY_ALL_EVENTS As Boolean = True

#End Region

End Module

End Namespace
