''' <summary>
''' Holds the factory defaults that the rest of the program falls back on when a device setting has
''' not been given, grouped by feature under regions, with a few paired recommended values where
''' they differ. Every entry is a Public Const in a Module, so callers use the names without
''' qualifying them. The compiler copies each value into the code that uses it, so after a change
''' every project that references this module must be rebuilt, not just this one. Enum-typed entries
''' take their members from DeviceEnums, so renaming or removing an enum member there breaks the
''' matching default here at compile time. Nothing here holds state or runs at run time; the only
''' logic is constant arithmetic that the compiler folds, such as minutes multiplied into seconds.
''' </summary>
Public Module DefaultConstants
#Region "GEn35 Volume, Tone, and Buzzer Defaults and Recommended Values"
    ''' <summary>
    ''' Three-digit dial code length; DEF_UPI_DTMF_DIGITS further down is also 3, and the two are
    ''' separate literals, so changing one does not move the other.
    ''' </summary>
    Public Const DEF_DIALCODE_LENGTH As Integer = 3                     ' ADDED 12.4.9f
    Public Const DEF_VOL_OFF_LOW As Integer = 0                         ' ADDED 12.4.9f
    Public Const DEF_VOL_OFF_MED As Integer = 0                         ' ADDED 12.4.9f
    Public Const DEF_VOL_OFF_HIGH As Integer = 0                        ' ADDED 12.4.9f
    ''' <summary>
    ''' The LOW, MED and HIGH off volumes default to 0, while the EMERG and ABS levels both default
    ''' to 6.
    ''' </summary>
    Public Const DEF_VOL_OFF_EMERG As Integer = 6                       ' ADDED 12.4.9f
    Public Const DEF_VOL_OFF_ABS As Integer = 6                         ' ADDED 12.4.9f
    ''' <summary>
    ''' Day and night switch points are stored as separate hour and minute integers on a 24-hour
    ''' scale (17 is above 12), so weekdays resolve to 06:00 (6 with 0) and 17:00 (17 with 0).
    ''' </summary>
    Public Const DEF_WEEK_DAY_HOUR As Integer = 6                       ' ADDED 12.4.9f
    Public Const DEF_WEEK_DAY_MINS As Integer = 0                       ' ADDED 12.4.9f
    Public Const DEF_WEEK_NIGHT_HOUR As Integer = 17                    ' ADDED 12.4.9f
    Public Const DEF_WEEK_NIGHT_MINS As Integer = 0                     ' ADDED 12.4.9f
    ''' <summary>
    ''' The weekend pairs resolve to 00:01 for day and 00:02 for night, so the two weekend switch
    ''' points differ only in their minutes field.
    ''' </summary>
    Public Const DEF_WKND_DAY_HOUR As Integer = 0                       ' ADDED 12.4.9f
    Public Const DEF_WKND_DAY_MINS As Integer = 1                       ' ADDED 12.4.9f
    Public Const DEF_WKND_NIGHT_HOUR As Integer = 0                     ' ADDED 12.4.9f
    Public Const DEF_WKND_NIGHT_MINS As Integer = 2                     ' ADDED 12.4.9f
#End Region

#Region "UPI and SIP Defaults and Recommended Values"
    ''' <summary>
    ''' 5060 is the standard SIP port for UDP and TCP, and all three plain ports share it; the _TLS
    ''' variants below use 5061, the standard SIP-over-TLS port, so code picking a port for a TLS
    ''' transport has to take it from the _TLS constant.
    ''' </summary>
    Public Const DEF_PROXY_PORT As Integer = 5060                       ' ADDED 12.4.6
    Public Const DEF_OUTBOUND_PORT As Integer = 5060                    ' ADDED 12.4.6
    Public Const DEF_SIP_PORT As Integer = 5060                         ' ADDED 12.4.6
    Public Const DEF_PROXY_PORT_TLS As Integer = 5061                   ' ADDED 12.4.6
    Public Const DEF_OUTBOUND_PORT_TLS As Integer = 5061                ' ADDED 12.4.6
    Public Const DEF_SIP_PORT_TLS As Integer = 5061                     ' ADDED 12.4.6
    ''' <summary>
    ''' The audio and video RTP ports are separate values (20000 against 12790), so the two media
    ''' streams do not default to the same port.
    ''' </summary>
    Public Const DEF_RTP_AUDIO_PORT As Integer = 20000                  ' ADDED 12.4.6
    Public Const DEF_RTP_VIDEO_PORT As Integer = 12790                  ' ADDED 12.4.6
    ''' <summary>
    ''' 96 is the lowest number in the dynamic range 96 to 127 that RTP sets aside for payload types
    ''' that have no static number.
    ''' </summary>
    Public Const DEF_RTP_VIDEO_PAYLOAD As Integer = 96                  ' ADDED 12.4.6
    Public Const DEF_SIP_VOX_SILENCE As Boolean = False                 ' ADDED 12.4.6
    Public Const DEF_SIP_OPTIONS_TIMER As Integer = 0                   ' ADDED 12.4.6
    Public Const DEF_SIP_KEEP_ALIVE_TIMER As Integer = 3600             ' ADDED 12.4.6
    Public Const DEF_SIP_RING_TIMEOUT As Integer = 0                    ' ADDED 12.4.6
    Public Const DEF_SIP_ASK_GROUP As Boolean = False                   ' ADDED 12.4.6
    Public Const DEF_SIP_MAX_CALLS As Integer = 1                       ' ADDED 12.4.6
    Public Const DEF_SIP_CALL_PRIORITY As Integer = 35                  ' ADDED 12.4.6
    Public Const DEF_SIP_VALIDATE_CERT As Boolean = False               ' ADDED 12.4.6
    Public Const DEF_SIP_SRTP As Boolean = False                        ' ADDED 12.4.6
    Public Const DEF_SIP_ENCRYPT_MEDIA As Boolean = False               ' ADDED 12.4.6
    Public Const DEF_SIP_PASS_CODE As String = ""                       ' ADDED 12.4.6
    ''' <summary>
    ''' Station and trunk calls get separate start keys here, while the VPH group below has a single
    ''' start key.
    ''' </summary>
    Public Const DEF_SIP_START_KEY_STATION As String = ""               ' ADDED 12.4.6
    Public Const DEF_SIP_START_KEY_TRUNK As String = "#"                ' ADDED 12.4.6
    ''' <summary>
    ''' Relay uses key "4" and switch uses key "6"; both take "*" to activate and "#" to deactivate.
    ''' The VPH group repeats the same characters as separate literals, so keeping both call types
    ''' consistent means editing both blocks.
    ''' </summary>
    Public Const DEF_SIP_RELAY_KEY As String = "4"                      ' ADDED 12.4.6
    Public Const DEF_SIP_RELAY_ACTIVATE As String = "*"                 ' ADDED 12.4.6
    Public Const DEF_SIP_RELAY_DEACTIVATE As String = "#"               ' ADDED 12.4.6
    Public Const DEF_SIP_SWITCH_KEY As String = "6"                     ' ADDED 12.4.6
    Public Const DEF_SIP_SWITCH_ACTIVATE As String = "*"                ' ADDED 12.4.6
    Public Const DEF_SIP_SWITCH_DEACTIVATE As String = "#"              ' ADDED 12.4.6
    ''' <summary>
    ''' The first-key wait is three times the inter-key wait (30 against 10); the VPH group below
    ''' uses the same pair.
    ''' </summary>
    Public Const DEF_SIP_FIRST_KEY_TIME As Integer = 30                 ' ADDED 12.4.6
    Public Const DEF_SIP_INTER_KEY_TIME As Integer = 10                 ' ADDED 12.4.6

    ''' <summary>
    ''' This group matches the SIP group above value for value. The one difference is its single
    ''' start key, where the SIP group splits into station and trunk start keys.
    ''' </summary>
    Public Const DEF_VPH_PASS_CODE As String = ""                       ' ADDED 12.4.6
    Public Const DEF_VPH_START_KEY As String = ""                       ' ADDED 12.4.6
    Public Const DEF_VPH_RELAY_KEY As String = "4"                      ' ADDED 12.4.6
    Public Const DEF_VPH_RELAY_ACTIVATE As String = "*"                 ' ADDED 12.4.6
    Public Const DEF_VPH_RELAY_DEACTIVATE As String = "#"               ' ADDED 12.4.6
    Public Const DEF_VPH_SWITCH_KEY As String = "6"                     ' ADDED 12.4.6
    Public Const DEF_VPH_SWITCH_ACTIVATE As String = "*"                ' ADDED 12.4.6
    Public Const DEF_VPH_SWITCH_DEACTIVATE As String = "#"              ' ADDED 12.4.6
    Public Const DEF_VPH_FIRST_KEY_TIME As Integer = 30                 ' ADDED 12.4.6
    Public Const DEF_VPH_INTER_KEY_TIME As Integer = 10                 ' ADDED 12.4.6
#End Region

#Region "Input DND Defaults and Recommended Values"
    ' ActivationOld Defaults
    Public Const DEF_SIP_ACTIVATION_TIME As Integer = 5                 ' ADDED 12.4.6
    ''' <summary>
    ''' SIP and VPH activation times default to 5, while input and relay activation times default to
    ''' 0.
    ''' </summary>
    Public Const DEF_VPH_ACTIVATION_TIME As Integer = 5                 ' ADDED 12.4.6
    Public Const DEF_INPUT_ACTIVATION_TIME As Integer = 0               ' ADDED 12.4.6
    Public Const DEF_RELAY_ACTIVATION_TIME As Integer = 0               ' ADDED 12.4.6

    Public Const DEF_INPUT_DND_PRIORITY As Integer = 5                  ' ADDED 12.4.9b
    ''' <summary>
    ''' Each REC_ constant pairs with the DEF_ constant above it. For duration the two agree (30 and
    ''' 30), but for notify the default 0 differs from the recommended 10, so choosing recommended
    ''' values over defaults changes only the notify setting in this region.
    ''' </summary>
    Public Const DEF_INPUT_DND_DURATION As Integer = 30                 ' ADDED 12.4.9b  ' CHANGED 12.4.9f
    Public Const REC_INPUT_DND_DURATION As Integer = 30                 ' ADDED 12.4.9b
    Public Const DEF_INPUT_DND_NOTIFY As Integer = 0                    ' ADDED 12.4.9b  ' CHANGED 12.4.9f
    Public Const REC_INPUT_DND_NOTIFY As Integer = 10                   ' ADDED 12.4.9b
#End Region

#Region "Security Management Defaults and Recommended Values"
    ''' <summary>
    ''' The protocol default is a member of DeviceEnums.SMProtocols, which an enum-typed Const
    ''' accepts; callers get the enum's underlying integer compiled in. Validation defaults to off
    ''' alongside it.
    ''' </summary>
    Public Const DEF_INPUT_SM_PROTOCOL As DeviceEnums.SMProtocols = DeviceEnums.SMProtocols.Http           ' ADDED 12.4.9a
    Public Const DEF_INPUT_SM_VALIDATE As Boolean = False                       ' ADDED 12.4.9a
#End Region

#Region "Call Timer Defaults"
    ''' <summary>
    ''' The _NORM variants default to 0 for both the idle timeout and the call timer, while the _IO
    ''' variants default to 5 and 600, so the two kinds of call start with different limits.
    ''' </summary>
    Public Const DEF_IDLE_TIMEOUT_NORM As Integer = 0               ' ADDED 12.4.12
    Public Const DEF_IDLE_TIMEOUT_IO As Integer = 5                  ' ADDED 12.4.12
    Public Const DEF_CALL_TIMER_NORM As Integer = 0                 ' ADDED 12.4.12
    Public Const DEF_CALL_TIMER_IO As Integer = 600                 ' ADDED 12.4.12
#End Region

#Region "Input/Relay Control Modes Defaults"
    ''' <summary>
    ''' Input and relay control modes both default to a member named InputPhone, and both deactivate
    ''' modes to one named InputOnly. They come from four separate enums, so each default has to be
    ''' changed against its own enum.
    ''' </summary>
    Public Const DEF_INPUT_CTL_MODE As DeviceEnums.InputCtlModes = DeviceEnums.InputCtlModes.InputPhone        ' ADDED 12.4.12
    Public Const DEF_RELAY_CTL_MODE As DeviceEnums.RelayCtlModes = DeviceEnums.RelayCtlModes.InputPhone        ' ADDED 12.4.12
    Public Const DEF_INPUT_DEACTIVATE_MODE As DeviceEnums.InputDeactivateModes = DeviceEnums.InputDeactivateModes.InputOnly  ' ADDED 12.4.12
    Public Const DEF_RELAY_DEACTIVATE_MODE As DeviceEnums.RelayDeactivateModes = DeviceEnums.RelayDeactivateModes.InputOnly  ' ADDED 12.4.12
#End Region

#Region "Audio Settings Defaults"
    Public Const DEF_VIDEO_PHONE_SYSTEM As Integer = 1          ' ADDED 12.5.0b

    Public Const DEF_CODEC_TYPE As DeviceEnums.Codecs = DeviceEnums.Codecs.G711                        ' ADDED 12.5.0d

    Public Const DEF_NUM_RINGS As Integer = 4                       ' ADDED 12.4.6
    Public Const DEF_NO_FWD_TIMEOUT As Integer = 5                  ' ADDED 12.4.12

    ' Adjustment Settings Volumes
    Public Const DEF_REC_VOL As Integer = 0                         ' ADDED 12.4.6
    ''' <summary>
    ''' Every adjustment volume in this group defaults to 0, as do the four screen tone volumes that
    ''' follow.
    ''' </summary>
    Public Const DEF_XMT_VOL As Integer = 0                         ' ADDED 12.4.6
    Public Const DEF_CHNL_PAGE_VOL As Integer = 0                   ' ADDED 12.4.6
    Public Const DEF_EXT_REC_VOL As Integer = 0                     ' ADDED 12.4.6
    Public Const DEF_EXT_XMT_VOL As Integer = 0                     ' ADDED 12.4.6
    Public Const DEF_SIP_REC_VOL As Integer = 0                     ' ADDED 12.4.6
    Public Const DEF_SIP_XMT_VOL As Integer = 0                     ' ADDED 12.4.6
    Public Const DEF_GLOBAL_PAGE_VOL As Integer = 0                 ' ADDED 12.4.6

    ' CPU 8 Screen Tone Volumes
    Public Const DEF_RING_TONE_VOL As Integer = 0                   ' ADDED 12.4.6
    Public Const DEF_RINGBACK_VOL As Integer = 0                    ' ADDED 12.4.6
    Public Const DEF_PRIVACY_VOL As Integer = 0                     ' ADDED 12.4.6     
    Public Const DEF_PREANN_VOL As Integer = 0                     ' ADDED 12.4.6     
    ' CPU 8 Screen Checkboxes
    Public Const DEF_PRIVACY_TONE As Boolean = True                ' ADDED 12.4.6
    ''' <summary>
    ''' The privacy tone and pre-announce checkboxes start enabled, while the one-way pre-announce
    ''' variant starts disabled.
    ''' </summary>
    Public Const DEF_PREANNOUNCE As Boolean = True                 ' ADDED 12.4.6
    Public Const DEF_ONEWAY_PREANNOUNCE As Boolean = False         ' ADDED 12.4.6
    ' UPIO Channel Page Vox
    Public Const DEF_CHNL_VOX As Boolean = False                    ' ADDED 12.4.6
#End Region

#Region "CPU8/CPU9 Audio Config Screen Defaults"
    ''' <summary>
    ''' Numerically 40 is above the input DND priority of 5 and above the call and countdown
    ''' priorities of 35.
    ''' </summary>
    Public Const DEF_DND_OVERRIDE As Integer = 40                   ' ADDED 12.4.9b
    Public Const DEF_RING_TONE_VALUE As Integer = 0                 ' ADDED 12.4.9f
    Public Const DEF_RINGBACK_TONE As Boolean = True                ' ADDED 12.4.9i
    Public Const DEF_INCOMPLETE_MSG As Boolean = False              ' ADDED 12.4.9i
#End Region

#Region "UPIO Page Channels"
    ' Analog Channel Params
    ' General Channel Settings
    Public Const DEF_CHNL_AUX_INPUT As Boolean = False              ' ADDED 12.4.6
    Public Const DEF_CHNL_DISABLE_SPEAKER As Boolean = False        ' ADDED 12.4.9c
    Public Const DEF_CHNL_HALF_DUPLEX As Boolean = False            ' ADDED 12.4.9c
    Public Const DEF_CHNL_AUTO_ANSWER As Boolean = False            ' ADDED 12.4.6
    Public Const DEF_CHNL_DTMF_TONE As Boolean = False              ' ADDED 12.4.9a - DEPRECATED 12.5.0d - Moved to new screen
#End Region

#Region "UPIO Call Queue Page Constants"
    Public Const DEF_DISABLE_CALL_QUEUE As Boolean = False          ' ADDED 12.4.9f
#End Region

#Region "UPIO Input Control Constants"
    Public Const DEF_INPUT_AUTO_ANSWER As Boolean = True            ' ADDED 12.4.9b
#End Region

#Region "UPIO Overrides Constants"
    Public Const DEF_VOICE_ANNOUNCE As Boolean = False              ' ADDED 12.4.6

    Public Const DEF_ANALOG_FAILOVER As Boolean = False             ' ADDED 12.4.9m

#End Region

#Region "UPIO Secondary Speaker Constants"
    Public Const DEF_SECONDARY_SPEAKER As Boolean = False
#End Region

#Region "Night Ringer Tone Defaults"
    Public Const DEF_NIGHT_RING_TONE As Integer = 0                 ' ADDED 12.4.6
    Public Const DEF_NIGHT_RING_VOL As Integer = 0                  ' ADDED 12.4.6
#End Region

#Region "Strobe Defaults and Recommended Values"
    ''' <summary>
    ''' The compiler folds 5 * 60 into 300, so callers see the value 300; the product form just
    ''' records five units of sixty.
    ''' </summary>
    Public Const DEF_STROBE_DURATION As Integer = 5 * 60            ' ADDED 12.4.9a
    Public Const DEF_STROBE_ALLOW_CANCEL As Boolean = True          ' ADDED 12.4.9a
#End Region

#Region "Encryption Defaults and Recommended Values"
    ''' <summary>
    ''' Communication encryption and audio encryption are independent flags with opposite defaults:
    ''' comms off, audio on.
    ''' </summary>
    Public Const DEF_ENCRYPT_COMMS As Boolean = False               ' ADDED 12.4.6
    Public Const DEF_ENCRYPT_AUDIO As Boolean = True                ' ADDED 12.4.6
#End Region

#Region "Web Access Enumerations"
    Public Const DEF_ACCESS_LEVEL As Integer = 2                    ' ADDED 12.4.6
#End Region

#Region "Ethernet LED Enumerations"
    Public Const DEF_LED_MODE As DeviceEnums.LED_Modes = DeviceEnums.LED_Modes.Ignore              ' ADDED 12.4.6
#End Region

#Region "IP Services Enabled - Defaults and Recommended Values"
    ''' <summary>
    ''' The three IP services in this group all default to enabled.
    ''' </summary>
    Public Const DEF_LLMNR_ACTIVE As Boolean = True                 ' ADDED 12.4.6
    Public Const DEF_SIP_ACTIVE As Boolean = True                   ' ADDED 12.4.6
    Public Const DEF_GMCAST_ACTIVE As Boolean = True                ' ADDED 12.4.6
#End Region

#Region "Advanced Settings - Defaults and Recommended Values"
    Public Const DEF_DISABLE_PAGE_OVERRIDE As Boolean = False       ' ADDED 12.4.6
    Public Const DEF_MC_LOOP_BLOCKING As Boolean = False            ' ADDED 12.4.12
    Public Const DEF_RELAY_TONE As String = "#"                     ' ADDED 12.4.6
    Public Const DEF_RELAY_CTL As Integer = 0                       ' ADDED 12.4.6
    Public Const DEF_RELAY_BLINK_RATE As Integer = 0                ' ADDED 12.4.6
    ''' <summary>
    ''' This blink state is a plain string, not an enum. Under Visual Basic's default Option Compare
    ''' Binary, string equality is case-sensitive, so a caller comparing against it must match the
    ''' upper-case spelling exactly.
    ''' </summary>
    Public Const DEF_RELAY_BLINK_ON As String = "CLOSED"            ' ADDED 12.4.6
#End Region

#Region "Talkback Control Defaults and Recommended Values"
    Public Const DEF_TB_DOORTIME As Integer = 5                     ' ADDED 12.4.9e
    Public Const DEF_TB_HOLDTIME As Integer = 10                    ' ADDED 12.4.9e
    Public Const DEF_TB_THRESHOLD As Integer = 1500                 ' ADDED 12.4.9e
    Public Const DEF_TB_XMTDELAY As Integer = 10                    ' ADDED 12.4.9e
#End Region

#Region "TOS Bits and Page Delay Defaults and Recommended Values"
    ''' <summary>
    ''' The TOS byte carries the DSCP value in its upper six bits, so 184 is DSCP 46 shifted left by
    ''' two (46 × 4 = 184), with the two low bits clear.
    ''' </summary>
    Public Const DEF_TOS_BITS As Integer = 184                       ' ADDED 12.4.6
    ''' <summary>
    ''' The pre-page delay is twice the post-page delay (500 against 250).
    ''' </summary>
    Public Const DEF_PAGE_DELAY_PRE As Integer = 500                ' Added 12.4.6 (ms)
    Public Const DEF_PAGE_DELAY_POST As Integer = 250               ' Added 12.4.6 (ms)
#End Region

#Region "Speaker Type Recommended Value"
    Public Const DEF_SIP_TRANSPORT As Integer = 0                   ' ADDED 12.4.3
    Public Const DEF_SPEAKER_TYPE As DeviceEnums.SpeakerTypes = DeviceEnums.SpeakerTypes.Type25Volt      ' ADDED 12.4.6
    Public Const DEF_OUTPUT_FILTER As Integer = 0                   ' ADDED 12.4.6 (None)
#End Region

#Region "Time Zone Offset Default Value"
    Public Const DEF_TZ_OFFSET As Integer = -300                    ' ADDED 12.4.5 (5 Hours * 60 Mins / Time is in Minutes)
#End Region

#Region "Paging Server Security Constants"
    ''' <summary>
    ''' The boot delay of 60 is twice the resend interval of 30, and the group handshake defaults to
    ''' on.
    ''' </summary>
    Public Const DEF_SW_BOOT_DELAY As Integer = 60                  ' ADDED 12.4.12
    Public Const DEF_SW_VALIDITY_DELAY As Integer = 0               ' ADDED 12.4.12
    Public Const DEF_SW_RESEND_INT As Integer = 30                  ' ADDED 12.4.12
    Public Const DEF_SW_RESEND_CHECK As Integer = 0                 ' ADDED 12.4.12
    Public Const DEF_SW_GROUP_HANDSHAKE As Boolean = True           ' ADDED 12.4.12
    Public Const DEF_SW_IGNORE_BOOT As Boolean = False              ' ADDED 13.0.3k
#End Region

#Region "Nortel and Digital Paging Interval Constants"
    Public Const DEF_NORTEL_PTIME As Integer = 20                   ' ADDED 12.4.7
    Public Const DEF_RINGBACK_TIMEOUT As Integer = 30               ' ADDED 12.4.8
    Public Const DEF_QUEUE_TIMEOUT As Integer = 30                  ' ADDED 12.5.0
    Public Const DEF_DIGITAL_INTERVAL As Integer = 1                ' ADDED 12.4.8
    ''' <summary>
    ''' 600 is also the default for DEF_CALL_TIMER_IO and DEF_WEB_TIMEOUT. Each is its own literal,
    ''' so changing one leaves the others as they are.
    ''' </summary>
    Public Const DEF_EMERG_XFER_TIMEOUT As Integer = 600            ' ADDED 12.5.0w
#End Region

#Region "NTP Server Configuration Constants"
    ''' <summary>
    ''' Hour 2 with minutes 45 gives a daily time of 02:45. The error rate of 30 is far shorter than
    ''' the regular rate of 3600.
    ''' </summary>
    Public Const DEF_NTP_HOUR As Integer = 2                        ' ADDED 12.4.9c
    Public Const DEF_NTP_MINUTES As Integer = 45                    ' ADDED 12.4.9c
    Public Const DEF_NTP_RATE As Integer = 3600                     ' ADDED 12.4.9c
    Public Const DEF_NTP_ERROR_RATE As Integer = 30                 ' ADDED 12.5.0x
    Public Const DEF_NTP_ORDER As DeviceEnums.NtpOrders = DeviceEnums.NtpOrders.DHCPOnly         ' ADDED 12.5.0.x
#End Region

#Region "Good Morning Clock Synchronization"
    Public Const DEF_PRESENCE_INTERVAL As Integer = 1               ' ADDED 12.5.0j
#End Region

#Region "Direct Control Input Sense Time"
    ''' <summary>
    ''' The RCA sense time of 1350 is somewhat more than twice the standard 625 (2 × 625 = 1250),
    ''' and both share the microsecond unit noted beside them.
    ''' </summary>
    Public Const DEF_DIRECT_CTRL_SENSE As Integer = 625             ' Micro-seconds   ' ADDED 12.4.9f
    Public Const DEF_RCA_DIRECT_CTRL_SENSE As Integer = 1350        ' Micro-seconds   ' ADDED 12.5.0x
    Public Const DEF_SILENCE_PERIOD As Integer = 325                ' Milli-seconds   ' ADDED 12.5.0w
#End Region

#Region "Auto Code Defaults"
    ''' <summary>
    ''' Kept as a String of three characters, the same length as DEF_DIALCODE_LENGTH. Code that
    ''' derives later codes from it has to parse it first.
    ''' </summary>
    Public Const DEF_FIRST_AUTO_CODE As String = "101"
#End Region

#Region "Clock Synchronization Interval Defaults"
    ''' <summary>
    ''' The BCD, RS485 and NTP synch intervals all default to 1, and the LCD restore delay defaults
    ''' to 60.
    ''' </summary>
    Public Const DEF_BCD_INTERVAL As Integer = 1
    Public Const DEF_RS485_INTERVAL As Integer = 1
    Public Const DEF_RESTORE_LCD_SECS As Integer = 60
    Public Const DEF_LCD_TIME_FORMAT As DeviceEnums.LCDTimeFormats = DeviceEnums.LCDTimeFormats.AMPM
    Public Const DEF_NTP_SYNCH_INTERVAL As Integer = 1
#End Region

#Region "Daylight Saving Time Defaults"
    ''' <summary>
    ''' Start and end dates are dotted strings, not numbers. The times are four-character strings so
    ''' the leading zero survives: as an Integer, "0200" would become 200 and lose its fixed width.
    ''' </summary>
    Public Const DEF_DST_START_DATE As String = "3.2.0"
    Public Const DEF_DST_START_TIME As String = "0200"
    Public Const DEF_DST_END_DATE As String = "11.1.0"
    Public Const DEF_DST_END_TIME As String = "0200"
    Public Const DEF_DST_TIME_OFFSET As Integer = 60                ' Minutes
#End Region

#Region "Supervision Test and System Time Defaults"
    ''' <summary>
    ''' These two times use the same four-character string form as the DST times, so a parser
    ''' written for one also fits the other.
    ''' </summary>
    Public Const DEF_SUP_TEST_TIME As String = "0333"
    Public Const DEF_SET_SYS_TIME As String = "0200"
#End Region

#Region "Network Port and Multicast Defaults"
    ''' <summary>
    ''' Network multicast uses a TTL of 32, half the router input TTL of 64 further down.
    ''' </summary>
    Public Const DEF_NET_TTL As Integer = 32
    Public Const DEF_NET_DHCP_TIMEOUT As Integer = 180
    Public Const DEF_NET_V1CTLPORT As Integer = 4096
    Public Const DEF_NET_V1MCAST As String = "239.1.1.1"
    Public Const DEF_NET_SETUPPORT As Integer = 4097
    ''' <summary>
    ''' The secure setup port 4120 sits directly below the debug ports 4121 and 4122, so the three
    ''' form a consecutive run.
    ''' </summary>
    Public Const DEF_NET_SEC_SETUPPORT As Integer = 4120
    Public Const DEF_NET_SETUPMCAST As String = "239.1.1.2"
    Public Const DEF_NET_V2AUDIOPORT As Integer = 4098
    Public Const DEF_NET_V2AUDIOMCAST As String = "239.1.1.3"
    Public Const DEF_NET_V2CTLPORT As Integer = 4099
    Public Const DEF_NET_V2CTLMCAST As String = "239.1.1.4"
    Public Const DEF_NET_INC_SECPORT As Boolean = False
    Public Const DEF_NET_DEBUG_MCAST As String = "239.1.1.5"
    Public Const DEF_NET_DEBUG_PORT As Integer = 4121
    Public Const DEF_NET_DEBUG_SEC_PORT As Integer = 4122
    ''' <summary>
    ''' The router port 4197 is exactly 100 above the setup port 4097. Both include flags in this
    ''' group default to off.
    ''' </summary>
    Public Const DEF_NET_ROUTER_PORT As Integer = 4197
    Public Const DEF_NET_INC_ROUTER_PORT As Boolean = False
#End Region

#Region "External Service Defaults"
    ''' <summary>
    ''' The email, syslog, SNMP and MQTT defaults are those protocols' standard ports (25, 514, 161
    ''' and 1883), and syslog starts on UDP.
    ''' </summary>
    Public Const DEF_EMAIL_PORT As Integer = 25
    Public Const DEF_SYSLOG_PORT As Integer = 514
    Public Const DEF_SYSLOG_TRANSPORT As DeviceEnums.SyslogTransport = DeviceEnums.SyslogTransport.UDP
    Public Const DEF_SYNAPPS_PORT As Integer = 6789
    Public Const DEF_POLYCOM_MCAST As String = "224.0.1.116"
    Public Const DEF_POLYCOM_PORT As Integer = 5001
    Public Const DEF_CISTERA_PORT As Integer = 6000
    Public Const DEF_CISTERA_VOLUME As Integer = 50
    Public Const DEF_SNMP_ENABLED As Boolean = True
    Public Const DEF_SNMP_PORT As Integer = 161
    Public Const DEF_SNMP_COMMUNITY As String = "Nortavio"
    Public Const DEF_STEALTH_ENABLE As Boolean = False
    Public Const DEF_STEALTH_PASSWORD As String = "lockdown"
    Public Const DEF_MQTT_PORT As Integer = 1883
    ''' <summary>
    ''' 4099 is also the value of DEF_NET_V2CTLPORT. They are separate literals, so moving one
    ''' leaves the other on 4099.
    ''' </summary>
    Public Const DEF_AUDIO_STATUS_PORT As Integer = 4099
    Public Const DEF_EXT_STATUS_BANK As Integer = 0
#End Region

#Region "Web Server Defaults"
    Public Const DEF_WEB_TIMEOUT As Integer = 600
    Public Const DEF_WEB_ENABLED As Boolean = True
    Public Const DEF_WEB_PASSWORD As String = "admin"
    ''' <summary>
    ''' Both HTTPS switches default to off, while the web server itself defaults to enabled.
    ''' </summary>
    Public Const DEF_WEB_HTTPS_FLAG As Boolean = False
    Public Const DEF_WEB_HTTPS_ONLY As Boolean = False
#End Region

#Region "InformaCast Defaults"
    ''' <summary>
    ''' The whole IC_ group defaults to disabled through this flag. The server prefix further down
    ''' holds only a path and query, with no scheme, host or port, so the port comes separately from
    ''' DEF_IC_SERVER_PORT.
    ''' </summary>
    Public Const DEF_IC_ENABLED As Boolean = False
    Public Const DEF_IC_USE_SERVER_TIME As Boolean = True
    Public Const DEF_IC_CONFIG_SIP As Boolean = False
    Public Const DEF_IC_REG_INTERVAL As Integer = 300
    Public Const DEF_IC_KEEP_ALIVE As Integer = 2
    Public Const DEF_IC_RTP_TIMEOUT As Integer = 5
    Public Const DEF_IC_SERVER_PORT As Integer = 8081
    Public Const DEF_IC_SERVER_PREFIX As String = "InformaCast/admin?cmd=spkr"
    Public Const DEF_IC_FONT_SIZE As DeviceEnums.SignFonts = DeviceEnums.SignFonts.Medium
    Public Const DEF_IC_FONT_COLOR As DeviceEnums.SignColors = DeviceEnums.SignColors.Red
    ''' <summary>
    ''' 50 is above the call and countdown priorities of 35 and the DND override of 40.
    ''' </summary>
    Public Const DEF_IC_HIGH_PRIORITY As Integer = 50
#End Region

#Region "Router Port Defaults"
    ''' <summary>
    ''' Each router port is its network counterpart plus 1000, for example setup 4097 → 5097 and
    ''' secure setup 4120 → 5120. All seven pairs in this group follow that offset, so keep it when
    ''' changing either side.
    ''' </summary>
    Public Const DEF_ROUTER_SETUPPORT As Integer = 5097
    Public Const DEF_ROUTER_SEC_SETUPPORT As Integer = 5120
    Public Const DEF_ROUTER_V1CTLPORT As Integer = 5096
    Public Const DEF_ROUTER_V2AUDIOPORT As Integer = 5098
    Public Const DEF_ROUTER_V2CTLPORT As Integer = 5099
    Public Const DEF_ROUTER_DEBUG_PORT As Integer = 5121
    Public Const DEF_ROUTER_DEBUG_SEC_PORT As Integer = 5122
    Public Const DEF_ROUTER_INPUT_TTL As Integer = 64
    Public Const DEF_ROUTER_INPUT_WHITELIST As Integer = -1
#End Region

#Region "Serial Port Defaults"
    ''' <summary>
    ''' These defaults give the common 8N1 framing at 9600 baud (eight data bits, no parity, one
    ''' stop bit) with no flow control. The control and data ports are consecutive (4001 and 4002).
    ''' </summary>
    Public Const DEF_SERIAL_BAUD_RATE As Integer = 9600
    Public Const DEF_SERIAL_STOP_BITS As Integer = 1
    Public Const DEF_SERIAL_PARITY As DeviceEnums.SerialParity = DeviceEnums.SerialParity.None
    Public Const DEF_SERIAL_DATA_BITS As Integer = 8
    Public Const DEF_SERIAL_FLOW_CONTROL As DeviceEnums.SerialFlowControl = DeviceEnums.SerialFlowControl.None
    Public Const DEF_SERIAL_CTRL_PORT As Integer = 4001
    Public Const DEF_SERIAL_DATA_PORT As Integer = 4002
    Public Const DEF_SERIAL_NUM_CONNECT As Integer = 4
    Public Const DEF_SERIAL_CONNECT_TIMEOUT As Integer = 0
#End Region

#Region "Static IP Defaults"
    Public Const DEF_NET_MASK As String = "255.255.255.0"
    Public Const DEF_VIP_STATIC_IP As String = "192.168.6.200"
    Public Const DEF_BF_STATIC_IP As String = "192.168.6.203"
    Public Const DEF_CPU_STATIC_IP As String = "1.1.1.1"
#End Region

#Region "Secure User Defaults"
    ''' <summary>
    ''' The PIN and password lengths share the value 4, but they are separate constants.
    ''' </summary>
    Public Const DEF_SECURE_PIN_LEN As Integer = 4
    Public Const DEF_SECURE_PASSWD_LEN As Integer = 4
    Public Const DEF_SECURE_USER_TYPE As DeviceEnums.UserTypes = DeviceEnums.UserTypes.PinOnly
    Public Const DEF_SECURE_ALLOW_OVERRIDE As Boolean = True
    Public Const DEF_SECURE_REQUIRE_ID As Boolean = False
    Public Const DEF_SECURE_USER_OVER_PORT As Boolean = False
    Public Const DEF_SECURE_ACCEPT_INSECURE As Boolean = False
#End Region

#Region "Sign Defaults"
    Public Const DEF_SIGN_ECO_MODE As Boolean = False
    Public Const DEF_SIGN_ECO_MINUTES As Integer = 5
    Public Const DEF_SIGN_IGNORE_LIGHT As Boolean = False
    ''' <summary>
    ''' The brightness bounds (3 to 12) and the raw bounds (4 to 48) are each stored low before
    ''' high. 48 / 4 and 12 / 3 both come out at whole numbers (12 and 4).
    ''' </summary>
    Public Const DEF_SIGN_MIN_BRIGHTNESS As Integer = 3
    Public Const DEF_SIGN_MAX_BRIGHTNESS As Integer = 12
    Public Const DEF_SIGN_LOW_RAW As Integer = 4
    Public Const DEF_SIGN_HIGH_RAW As Integer = 48
    ''' <summary>
    ''' The clock colour, the text colour and DEF_IC_FONT_COLOR all default to Red through three
    ''' independent constants.
    ''' </summary>
    Public Const DEF_SIGN_CLOCK_COLOR As DeviceEnums.SignColors = DeviceEnums.SignColors.Red
    Public Const DEF_SIGN_CLOCK_FORMAT As DeviceEnums.ClockFormats = DeviceEnums.ClockFormats.Large12PM
    Public Const DEF_SIGN_TEXT_COLOR As DeviceEnums.SignColors = DeviceEnums.SignColors.Red
    Public Const DEF_SIGN_LANGUAGE As DeviceEnums.SignLanguages = DeviceEnums.SignLanguages.English
    Public Const DEF_SIGN_TIMED_BRIGHTNESS As Boolean = False
#End Region

#Region "Countdown Timer/Clock Constants"
    ''' <summary>
    ''' Same value as DEF_SIP_CALL_PRIORITY (35), held as its own literal.
    ''' </summary>
    Public Const DEF_COUNTDOWN_PRIORITY As Integer = 35             ' ADDED 12.4.9c
    ' Countdown Timer Constants that are same for both FeaturePack and V2
    Public Const DEF_COUNTDOWN_SECS As Integer = 15 * 60            ' ADDED 12.4.9c
    ''' <summary>
    ''' The 15 * 60 default above folds to 900, which is a whole number of these 60-step increments
    ''' (15) and lies between DEF_COUNTDOWN_MIN (60) and DEF_COUNTDOWN_MAX, which folds to 3600.
    ''' </summary>
    Public Const DEF_COUNTDOWN_INC As Integer = 60                  ' ADDED 12.4.9c
    Public Const DEF_COUNTDOWN_NEG As Integer = -10                 ' ADDED 12.4.9c
    Public Const DEF_COUNTDOWN_MIN As Integer = 60                  ' ADDED 12.4.9c
    ' Countdown Timer Constants that are different between Routers (except MercuryVoip and InputBase that use a Featurepack2 intf)
    Public Const DEF_COUNTDOWN_MAX As Integer = 60 * 60             ' ADDED 12.4.9c
    Public Const DEF_COUNTDOWN_WARN As Integer = 0                  ' ADDED 12.4.9c
    ' Countdown Timer Constants that are only used by MercuryVoip and InputBase
    Public Const DEF_COUNTUP_MAX As Integer = 359999                ' ADDED 12.4.9q
    ''' <summary>
    ''' DEF_COUNTUP_MAX above, 359999, equals 99 × 3600 + 59 × 60 + 59, which reads as 99:59:59 in
    ''' hours, minutes and seconds.
    ''' </summary>
    Public Const DEF_COUNTUP_ROLL As Boolean = False                ' ADDED 12.4.9q
    Public Const DEF_COUNTDOWN_GO_NEG As Boolean = False            ' ADDED 12.5.0m
    Public Const DEF_COUNTDOWN_BUZZ_ZERO As Boolean = False         ' ADDED 12.5.0m
    Public Const DEF_COUNTDOWN_VERBOSITY As DeviceEnums.CountdownVerbosity = DeviceEnums.CountdownVerbosity.None   ' ADDED 12.5.0w
#End Region

#Region "RCA Control Constants"
    ''' <summary>
    ''' Control and one-way traffic use separate multicast groups. Control, one-way and HF ports run
    ''' in order from 10010 to 10012, while the scan port 10051 sits outside that run.
    ''' </summary>
    Public Const DEF_RCA_CTL_MCAST As String = "239.59.1.10"        ' ADDED 13.1.3b
    Public Const DEF_RCA_CTL_PORT As Integer = 10010                ' ADDED 12.4.12  ' CHANGED 13.1.3b
    Public Const DEF_RCA_SCAN_PORT As Integer = 10051               
    Public Const DEF_RCA_OW_MCAST As String = "239.59.1.2"          ' ADDED 13.1.3b
    Public Const DEF_RCA_OW_PORT As Integer = 10011                 ' ADDED 12.4.12  ' CHANGED 13.1.3b
    Public Const DEF_RCA_HF_PORT As Integer = 10012                 ' ADDED 12.4.12  ' CHANGED 13.1.3b
    Public Const DEF_RCA_PRE_ANN_LEN As Integer = 8                 ' ADDED 12.4.12
    ''' <summary>
    ''' Every HF level in this group is 6 except the from-speaker level of 2, and both OW levels are
    ''' 4.
    ''' </summary>
    Public Const DEF_RCA_HF_TO_SPKR As Integer = 6                  ' ADDED 12.4.12
    Public Const DEF_RCA_HF_FROM_SPKR As Integer = 2                ' ADDED 12.4.12
    Public Const DEF_RCA_HF_PRIVACY As Integer = 6                  ' ADDED 12.4.12
    Public Const DEF_RCA_HF_PRE_ANN As Integer = 6                  ' ADDED 12.4.12
    Public Const DEF_RCA_HF_CONF As Integer = 6                     ' ADDED 12.5.0
    Public Const DEF_RCA_OW_TO_SPKR As Integer = 4                  ' ADDED 12.4.12
    Public Const DEF_RCA_OW_PRE_ANN As Integer = 4                  ' ADDED 12.4.12
#End Region

#Region "RCA Backend Paging Server Defs"
    Public Const DEF_HW_PAGE_SOURCE As Integer = 1                     ' ADDED 12.4.11
    Public Const DEF_HW_PAGE_DEST As Integer = 0                     ' ADDED 12.4.11
    Public Const DEF_HW_ABS_TIMEOUT As Integer = 0                     ' ADDED 12.4.11
    Public Const DEF_HW_SILENCE_TIMEOUT As Integer = 0                     ' ADDED 12.4.11
    Public Const DEF_SW_CTRL_ABS_TIMEOUT As Integer = 0                     ' ADDED 12.4.11
    Public Const DEF_SW_CTRL_SILENCE_TIMEOUT As Integer = 0                     ' ADDED 12.4.11
#End Region

#Region "UPIO Pass Code Defaults and Recommended Security Defaults"
    Public Const DEF_UPI_PAGE_SEC_CODE As String = ""                 ' ADDED 12.4.9c
    Public Const DEF_UPI_PASS_CODE As String = "9972"               ' ADDED 12.4.9c
    Public Const DEF_UPI_REVERSE_FXS_LEADS As Boolean = False
#End Region

#Region "UPIO Page Volume Attenuation Defaults"
    ''' <summary>
    ''' This is the only Double in the module. The compiler widens the Integer literal -10 to a
    ''' Double, so callers get -10.0.
    ''' </summary>
    Public Const DEF_UPI_PAGE_VOLUME As Double = -10                ' ADDED 12.3.9a
#End Region

#Region "UPIO Recording and Database Default Values"
    Public Const DEF_UPI_CUSTOM_PAGE_SOUND As Boolean = False       ' ADDED 13.0.2e  c
    Public Const DEF_UPI_STORE_FWD As DeviceEnums.StoreFwdTypes = DeviceEnums.StoreFwdTypes.Live             ' ADDED 12.3.9a
    Public Const DEF_UPI_FWD_REPEAT As Integer = 0                  ' ADDED 12.4.6
#End Region

#Region "UPIO Pre-Page Paging Tone Default Value"
    Public Const DEF_UPI_PRE_PAGE_TONE As Boolean = True            ' ADDED 12.3.5
#End Region

#Region "UPIO Inter-Page Delay Default Value"
    Public Const DEF_UPI_INTER_PAGE_DELAY As Integer = 1           ' ADDED 12.3.9a
#End Region

#Region "UPIO DTMF Tone Defaults"
    ''' <summary>
    ''' DTMF signalling defaults to off. The digit count of 3 and delay of 2 are defined alongside
    ''' it regardless.
    ''' </summary>
    Public Const DEF_UPI_DTMF_SIGNAL As Boolean = False             ' ADDED 12.4.11   ' CHANGED 13.1.2e
    Public Const DEF_UPI_DTMF_DIGITS As Integer = 3                 ' ADDED 12.4.11
    Public Const DEF_UPI_DTMF_DELAY As Integer = 2                  ' ADDED 12.4.11
#End Region

#Region "UPIO POTS Priority Default Value"
    Public Const DEF_UPI_POTS_PRIORITY As DeviceEnums.PotsPriorities = DeviceEnums.PotsPriorities.Medium        ' ADDED 12.4.6
#End Region

#Region "UPIO Page Output Mode"
    Public Const DEF_UPI_PAGE_MODE As DeviceEnums.UPIPageModes = DeviceEnums.UPIPageModes.Analog              ' ADDED 12.4.11
#End Region

#Region "UPIO FXS/FXO Constants"
    Public Const DEF_UPI_FXS_RING_TIMEOUT As Integer = 30                   ' ADDED 12.4.7
    Public Const DEF_UPI_FXO_OUT_HOOK_DELAY As Integer = 1500               ' ADDED 12.4.7
    Public Const DEF_UPI_FXO_OUT_CID_WAIT As Boolean = False                ' ADDED 13.0.2e
    Public Const DEF_UPI_FXO_AUTO_DEST As String = ""                       ' ADDED 12.4.7
    ''' <summary>
    ''' FXO and FXS destination types both default to SIP_Only from the same RPDestTypes enum, so
    ''' callers can compare them directly.
    ''' </summary>
    Public Const DEF_UPI_FXO_DEST_TYPE As DeviceEnums.RPDestTypes = DeviceEnums.RPDestTypes.SIP_Only           ' ADDED 12.4.7
    Public Const DEF_UPI_FXS_DEST_TYPE As DeviceEnums.RPDestTypes = DeviceEnums.RPDestTypes.SIP_Only           ' ADDED 12.4.7    
    Public Const DEF_UPI_DIAL_TONE_TYPE As DeviceEnums.UPIDialToneTypes = DeviceEnums.UPIDialToneTypes.Standard     ' ADDED 12.4.9c
    Public Const DEF_UPI_FXO_REC_VOL As Integer = 0                         ' ADDED 12.4.9c
    Public Const DEF_UPI_FXO_XMT_VOL As Integer = 0                         ' ADDED 12.4.9c
    Public Const DEF_UPI_AUTO_DTMF As String = ""                         ' ADDED 12.5.0
#End Region

#Region "VLAN Back-end Tagging Constants"
    Public Const DEF_VLAN_LLDP_TIMEOUT As Integer = 60                      ' ADDED 13.1.4
    Public Const DEF_VLAN_APP_TYPE As DeviceEnums.VlanAppTypes = DeviceEnums.VlanAppTypes.Voice              ' ADDED 12.4.9f
#End Region

#Region "IGMP Keep Alive Constants"
    Public Const DEF_IGMP_KA_ENABLED As Boolean = False                     ' ADDED 12.5.0
    Public Const DEF_IGMP_KA_INTERVAL As Integer = 10                       ' ADDED 12.5.0
    ''' <summary>
    ''' Port 4127 sits just above the 4120 to 4122 setup and debug run. Keep-alive itself defaults
    ''' to disabled.
    ''' </summary>
    Public Const DEF_IGMP_KA_PORT As Integer = 4127                         ' ADDED 12.5.0
#End Region

#Region "Network Configuration Interface Type Constants"
    ''' <summary>
    ''' A new device defaults to Ethernet plus WiFi, with no WiFi authentication and the access
    ''' point enabled.
    ''' </summary>
    Public Const DEF_INTF_CONFIG_TYPE As DeviceEnums.IntfConfigTypes = DeviceEnums.IntfConfigTypes.EthernetWiFi        ' ADDED 12.5.1
    Public Const DEF_WIFI_AUTH_TYPE As DeviceEnums.WiFiAuthTypes = DeviceEnums.WiFiAuthTypes.None            ' ADDED 12.5.1
    Public Const DEF_WIFI_AP_ENABLED As Boolean = True                          ' ADDED 13.0.1
#End Region

End Module
