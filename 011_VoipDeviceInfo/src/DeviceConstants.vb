''' <summary>
''' Holds only compile-time constants shared across the program: string tags for hardware platforms,
''' network daemons, priorities, and switch, relay, syslog and multicast states, plus integer limits
''' for configuration fields. Many numeric values come in _MIN/_MAX pairs or as _LEN field widths.
''' Names ending in _NONE, _OFF or _DUMMY give sentinel values, such as ROUTER_OUTPUTLIST_NONE = -1.
''' Nothing here runs or keeps state, and Visual Basic copies each Const into the code that uses it,
''' so other assemblies keep old values until they are rebuilt. DEF_PLATFORM is defined as
''' CF_PLATFORM, so the two always stay equal.
''' </summary>
Public Module DeviceConstants

    Public Const MODEL_PREFIX As String = "VIP-"

    Public Const SAMPLE_MAC_PREFIX As String = "FF-FF-FF"
    Public Const DUMMY_MAC As String = "00-00-00-00-00-00"
    Public Const EMPTY_IP As String = "0.0.0.0"

    Public Const FTP_DAEMON As String = "ftp"
    Public Const SSH_DAEMON As String = "ssh"
    Public Const TELNET_DEAMON As String = "telnet"

    Public Const DEFAULT_CHANNEL_CODE As String = "801"
    Public Const DEFAULT_AUTO_DEST As String = "987"
    Public Const DEFAULT_AUDIO_GROUP As String = "999"
    Public Const DEFAULT_LAST_UPDATE_NAME As String = "local"


    Public Const DATA_PLATFORM As String = "DATA_UPDATE"
    Public Const ALL_PLATFORM_PREFIX As String = "ALL_"
    Public Const CF_PREFIX As String = "COLD"
    Public Const CF_PLATFORM As String = "COLDFIRE"
    Public Const IMX_PLATFORM As String = "IMX"
    Public Const OD_PLATFORM As String = "OD"
    Public Const MI_PLATFORM As String = "MI"
    Public Const DSPG_PLATFORM As String = "DSPG"
    Public Const RPI_PLATFORM As String = "RPI"
    Public Const BF_PLATFORM_MAIN As String = "BLKFIN"
    Public Const BF_PLATFORM_ALT As String = "BLACKFIN"
    Public Const DEF_PLATFORM As String = CF_PLATFORM

    ' Group Multicast

    Public Const TOOL_GRPMCAST_MAJOR As Integer = 2
    Public Const TOOL_GRPMCAST_MINOR As Integer = 3

    Public Const BASE_INPUT_INDEX As Integer = 0

    Public Const PRIORITY_MIN As Integer = 0
    Public Const PRIORITY_MAX As Integer = 99

    Public Const PRIORITY_DEFAULT As Integer = 10
    Public Const PRIORITY_NONE As Integer = 0
    Public Const PRIORITY_LOW As Integer = 10
    Public Const PRIORITY_MED As Integer = 20
    Public Const PRIORITY_HIGH As Integer = 30
    Public Const PRIORITY_EMERG As Integer = 40
    Public Const PRIORITY_ABS As Integer = 50

    Public Const INPUT_LED_NOT_USED As Integer = 255

    Public Const INPUT_ACTIVE_OPEN As Integer = 0
    Public Const INPUT_ACTIVE_CLOSED As Integer = 1

    Public Const STROBE_DURATION_MIN As Integer = 1
    Public Const STROBE_DURATION_MAX As Integer = 86400

    Public Const RELAY_CTL_ON_KEYPRESS As Integer = 0
    Public Const RELAY_CTL_ON_CALL As Integer = 1

    Public Const SUPER_FAIL_THRESHOLD_MIN As Integer = 2
    Public Const SUPER_FAIL_THRESHOLD_MAX As Integer = 10

    Public Const SUPER_SYSLOG_MSG_LENGTH As Integer = 50

    Public Const RELAY_NOTIFY_DELAY_MIN As Integer = 0
    Public Const RELAY_NOTIFY_DELAY_MAX As Integer = 300

    Public Const STD_NUM_RINGS_MAX As Integer = 5
    Public Const EXT_NUM_RINGS_MAX As Integer = 20
    Public Const NO_FWD_TIMEOUT_MAX As Integer = 20

    Public Const TZ_EASTERN_VAL As Integer = 0
    Public Const TZ_CENTRAL_VAL As Integer = 1
    Public Const TZ_MOUNTAIN_VAL As Integer = 2
    Public Const TZ_PACIFIC_VAL As Integer = 3

    Public Const TZ_UTC_OFF As Integer = 0
    Public Const TZ_EASTERN_OFF As Integer = -5
    Public Const TZ_CENTRAL_OFF As Integer = -6
    Public Const TZ_MOUNTAIN_OFF As Integer = -7
    Public Const TZ_PACIFIC_OFF As Integer = -8
    Public Const TZ_ALASKA_OFF As Integer = -9
    Public Const TZ_HAWAII_OFF As Integer = -10
    Public Const TZ_HOURS_OFF_MIN As Integer = -12
    Public Const TZ_HOURS_OFF_MAX As Integer = 14

    Public Const PRE_OFF_MIN As Integer = -24

    Public Const VOL_OFF_MIN As Integer = -12
    Public Const VOL_OFF_MAX As Integer = 12


    Public Const CHANNEL_VOL_MIN As Integer = -48
    Public Const CHANNEL_VOL_MAX As Integer = 28


    Public Const PAGE_DELAY_MIN As Integer = 0
    Public Const PAGE_DELAY_MAX As Integer = 9999

    Public Const TB_DOORTIME_MIN As Integer = 1
    Public Const TB_DOORTIME_MAX As Integer = 5
    Public Const TB_DOORTIME_EXT_MAX As Integer = 99


    Public Const TB_HOLDTIME_MIN As Integer = 1
    Public Const TB_HOLDTIME_MAX As Integer = 50

    Public Const TB_THRESHOLD_MIN As Integer = 1
    Public Const TB_THRESHOLD_MAX As Integer = 32767

    Public Const TB_XMTDELAY_MIN As Integer = 1
    Public Const TB_XMTDELAY_MAX As Integer = 50


    Public Const PLAY_COUNT_MIN As Integer = 1
    Public Const PLAY_COUNT_MAX As Integer = 4

    Public Const PORT_FIRST As Integer = 1
    Public Const PORT_MIN As Integer = 1024
    Public Const PORT_MAX As Integer = 65535

    Public Const SUPER_SYSLOG_LENGTH As Integer = 50
    Public Const SUPER_RPT_INTERVAL_MAX As Integer = 604800

    Public Const SECURE_SRC_FIRST_ID As Integer = 8

    Public Const SECURE_PIN_LEN_MIN As Integer = 4
    Public Const SECURE_PIN_LEN_MAX As Integer = 8

    Public Const SECURE_PASSWD_LEN_MIN As Integer = 4
    Public Const SECURE_PASSWD_LEN_MAX As Integer = 8

    Public Const POLYCOM_GROUP_MIN As Integer = 1
    Public Const POLYCOM_GROUP_MAX As Integer = 25
    Public Const POLYCOM_GROUP_OFFSET As Integer = 25

    Public Const EXT_STATUS_BANK_MIN As Integer = 0
    Public Const EXT_STATUS_BANK_MAX As Integer = 999

    Public Const AUDIO_STATUS_ADDR_LEN_MAX As Integer = 100
    Public Const AUDIO_STATUS_ID_LEN_MAX As Integer = 50

    Public Const STEALTH_PASSWD_LEN_MAX As Integer = 20

    Public Const SYNAPPS_DESC As String = "Revolution"
    Public Const SYNAPPS_SERVERS_MAX As Integer = 4
    Public Const NTP_BACKUP_SERVERS_MAX As Integer = 2

    Public Const IC_REG_SERVERS_MAX As Integer = 12

    Public Const IC_REG_INTERVAL_MIN As Integer = 0
    Public Const IC_REG_INTERVAL_MAX As Integer = 3600

    Public Const IC_KEEP_ALIVE_MIN As Integer = 0
    Public Const IC_KEEP_ALIVE_MAX As Integer = 3600

    Public Const IC_RTP_TIMEOUT_MIN As Integer = 2
    Public Const IC_RTP_TIMEOUT_MAX As Integer = 60

    Public Const IC_PRIORITY_LEVEL_MIN As Integer = 1
    Public Const IC_PRIORITY_LEVEL_MAX As Integer = 100

    Public Const IC_PREFIX_LEN_MAX As Integer = 255

    Public Const NORTEL_PTIME_MIN As Integer = 0
    Public Const NORTEL_PTIME_MAX As Integer = 60

    Public Const NORTEL_NUM_GROUPS As Integer = 9
    Public Const NORTEL_NUM_ENTRY As Integer = 50

    Public Const NORTEL_DESC_LEN As Integer = 32

    Public Const CHANNEL_SIZE_INIT As Integer = 4
    Public Const CHANNEL_SIZE_EXT As Integer = 8
    Public Const CHANNEL_SIZE_MAX As Integer = 192
    Public Const SECS_FOR_RESET As Integer = 30

    Public Const SIP_PHONENUM_LEN As Integer = 32
    Public Const SIP_EXTENSION_LEN As Integer = 32
    Public Const SIP_AUTODEST_LEN As Integer = 64
    Public Const SIP_FWD_REQUEST_LEN As Integer = 64
    Public Const SIP_PROXY_LEN As Integer = 64
    Public Const SIP_USERNAME_LEN As Integer = 32
    Public Const SIP_SECRET_LEN As Integer = 32
    Public Const SIP_REALM_LEN As Integer = 64
    Public Const SIP_FWD_BUSY_LEN As Integer = 64

    Public Const CID_NAME_LEN As Integer = 15
    Public Const CID_NUM_LEN As Integer = 10
    Public Const INPUT_DND_DURATION_MAX As Integer = 1440
    Public Const INPUT_DND_NOTIFY_MAX As Integer = 1440

    Public Const INPUT_SM_ADDRESS_LEN As Integer = 63
    Public Const INPUT_SM_PLAYLIST_LEN As Integer = 30
    Public Const INPUT_SM_TOKEN_LEN As Integer = 231

    Public Const INPUT_EXTSUPER_MSG_LEN As Integer = 40

    Public Const COMMENTS_LEN As Integer = 1000

    Public Const AUTO_DTMF_GROUP_NORM_LEN As Integer = 64
    Public Const AUTO_DTMF_GROUP_SIP_LEN As Integer = 32
    Public Const AUTO_DTMF_CHANNEL_ORIG_LEN As Integer = 19
    Public Const AUTO_DTMF_CHANNEL_LONG_LEN As Integer = 64
    Public Const AUTO_DTMF_UPI_LEN As Integer = 64
    Public Const FXO_AUTO_DEST_LEN As Integer = 64

    Public Const HOTP_TOKEN_LEN As Integer = 50
    Public Const HOTP_KEY_LEN As Integer = 100

    Public Const RCA_NAME_LEN As Integer = 15
    Public Const BOX_NAME_LEN As Integer = 19
    Public Const SRV_NAME_LEN As Integer = 30

    Public Const HOST_NAME_SECT_LEN As Integer = 63
    Public Const HOST_NAME_FULL_LEN As Integer = 255
    Public Const SHORT_HOST_SECT_LEN As Integer = 31
    Public Const SHORT_HOST_FULL_LEN As Integer = 63

    Public Const MAX_DIALCODE_LENGTH As Integer = 11

    Public Const SNMP_COMMUNITY_LEN As Integer = 30
    Public Const SNMP_CONTACT_LEN As Integer = 255
    Public Const SNMP_LOCATION_LEN As Integer = 255

    Public Const BOX_CHNL_DESC_LEN As Integer = 19
    Public Const EXT_CHNL_DESC_LEN As Integer = 30

    Public Const AUDIO_GROUP_NAME_LEN As Integer = 30
    Public Const CTRL_GROUP_NAME_LEN As Integer = 30
    Public Const MISC_CODE_DESC_LEN As Integer = 30
    Public Const RELAY_NAME_LEN As Integer = 30
    Public Const INPUT_NAME_LEN As Integer = 30
    Public Const SIP_DESC_LEN As Integer = 30
    Public Const SECURE_USER_DESC_LEN As Integer = 30
    Public Const SCOPE_DESC_LEN As Integer = 30
    Public Const THREAT_LEVEL_DESC_LEN As Integer = 30
    Public Const VIRT_RELAY_DESC_LEN As Integer = 30


    Public Const MAX_GROUP_SELECT As Integer = 5
    Public Const MAX_HUNT_MEMBERS As Integer = 4
    Public Const MAX_DEVICE_SUPER_ITEMS As Integer = 1000
    Public Const MAX_CTRL_GROUP_ITEMS As Integer = 80

    Public Const NUM_848_INPUT_RELAY As Integer = 8

    Public Const MAX_GROUP_MULTICAST As Integer = 0


    Public Const ROUTER_OUTPUT_FIRST As Integer = 1
    Public Const ROUTER_OUTPUT_NONE As Integer = 0

    Public Const ROUTER_INPUT_COUNT As Integer = 500
    Public Const ROUTER_INPUT_FIRST As Integer = 1
    Public Const ROUTER_INPUT_LAST As Integer = 500
    Public Const ROUTER_INPUT_NONE As Integer = 0

    Public Const ROUTER_OUTPUTLIST_COUNT As Integer = 50
    Public Const ROUTER_OUTPUTLIST_FIRST As Integer = 0
    Public Const ROUTER_OUTPUTLIST_LAST As Integer = 49
    Public Const ROUTER_OUTPUTLIST_NONE As Integer = -1

    Public Const FIRST_SCOPE_ID As Integer = 1
    Public Const FIRST_SIP_EXT As Integer = 1
    Public Const SIP_TRUNK_CHANNEL As Integer = 9999
    Public Const NUM_SIP_BACKUP_SERVERS As Integer = 3
    Public Const NUM_ADVANCED_SIP As Integer = 8

    Public Const MAX_SIP_STORE_PLAY As Integer = 4
    Public Const MAX_SIP_STATION_GROUPS As Integer = 256
    Public Const MAX_SIP_TRUNK_GROUPS As Integer = 50
    Public Const MAX_SIP_EXTENSIONS As Integer = 100

    Public Const SIP_OPTIONS_TIMER_MIN As Integer = 10
    Public Const SIP_OPTIONS_TIMER_MAX As Integer = 300

    Public Const SIP_KEEP_ALIVE_TIMER_MIN As Integer = 20
    Public Const SIP_KEEP_ALIVE_TIMER_MAX As Integer = 14200

    Public Const SIP_RING_TIMEOUT_NONE As Integer = 0
    Public Const SIP_RING_TIMEOUT_MIN As Integer = 5
    Public Const SIP_RING_TIMEOUT_MAX As Integer = 120

    Public Const FXS_RING_TIMEOUT_NONE As Integer = 0
    Public Const FXS_RING_TIMEOUT_MIN As Integer = 5
    Public Const FXS_RING_TIMEOUT_MAX As Integer = 120


    Public Const SIP_ANNOUNCE_AVAIL As Integer = 0
    Public Const SIP_ANNOUNCE_ALL As Integer = 1
    Public Const SIP_ANNOUNCE_OVERRIDE As Integer = 2

    Public Const SIP_PASS_CODE_LEN As Integer = 8

    Public Const SIP_FIRST_KEY_TIME_MIN As Integer = 0
    Public Const SIP_FIRST_KEY_TIME_MAX As Integer = 60

    Public Const SIP_INTER_KEY_TIME_MIN As Integer = 5
    Public Const SIP_INTER_KEY_TIME_MAX As Integer = 20

    Public Const VPH_PASS_CODE_LEN As Integer = 8

    Public Const VPH_FIRST_KEY_TIME_MIN As Integer = 0
    Public Const VPH_FIRST_KEY_TIME_MAX As Integer = 60

    Public Const VPH_INTER_KEY_TIME_MIN As Integer = 5
    Public Const VPH_INTER_KEY_TIME_MAX As Integer = 20

    Public Const SIP_ACTIVATION_TIME_MAX As Integer = 99
    Public Const VPH_ACTIVATION_TIME_MAX As Integer = 99
    Public Const INPUT_ACTIVATION_TIME_MAX As Integer = 99
    Public Const RELAY_ACTIVATION_TIME_MAX As Integer = 99

    Public Const NTP_NORM_MIN As Integer = 30
    Public Const NTP_ERROR_MIN As Integer = 10
    Public Const NTP_RATE_MAX As Integer = 86400

    Public Const DIRECT_CTRL_SENSE_MIN As Integer = 0
    Public Const DIRECT_CTRL_SENSE_MAX As Integer = 32767


    Public Const SILENCE_PERIOD_MIN As Integer = 0
    Public Const SILENCE_PERIOD_MAX As Integer = 1000

    Public Const QUEUE_TIMEOUT_MIN As Integer = 1
    Public Const QUEUE_TIMEOUT_MAX As Integer = 120
    Public Const RINGBACK_TIMEOUT_MIN As Integer = 1
    Public Const RINGBACK_TIMEOUT_MAX As Integer = 3600

    Public Const DIGITAL_INTERVAL_MIN As Integer = 1
    Public Const DIGITAL_INTERVAL_MAX As Integer = 3600

    Public Const PRESENCE_INTERVAL_MIN As Integer = 1
    Public Const PRESENCE_INTERVAL_MAX As Integer = 60


    Public Const RESTORE_LCD_MIN As Integer = 1
    Public Const RESTORE_LCD_MAX As Integer = 10

    Public Const RESTORE_LCD_SECS_MIN As Integer = 60
    Public Const RESTORE_LCD_SECS_MAX As Integer = 600


    Public Const EMERG_XFER_TIMEOUT_MIN As Integer = 1
    Public Const EMERG_XFER_TIMEOUT_MAX As Integer = 5999


    Public Const RTP_VIDEO_PAYLOAD_MIN As Integer = 96
    Public Const RTP_VIDEO_PAYLOAD_MAX As Integer = 127

    Public Const MIN_VIDEO_BITRATE As Integer = 128

    Public Const CISTERA_VOLUME_MIN As Integer = 0
    Public Const CISTERA_VOLUME_MAX As Integer = 100

    Public Const OADP_DURATION_MIN As Integer = 0
    Public Const OADP_DURATION_MAX As Integer = 86400


    Public Const TOS_DUMMY As Integer = 999
    Public Const TOS_MIN As Integer = 0
    Public Const TOS_MAX As Integer = 255

    Public Const IDLE_TIMEOUT_MIN As Integer = 0
    Public Const IDLE_TIMEOUT_MAX As Integer = 60
    Public Const IDLE_TIMEOUT_STEP As Integer = 5

    Public Const CALL_TIMER_MIN As Integer = 0
    Public Const CALL_TIMER_MAX As Integer = 600
    Public Const CALL_TIMER_STEP As Integer = 15


    Public Const SERIAL_NUM_CONNECT_MIN As Integer = 1
    Public Const SERIAL_NUM_CONNECT_MAX As Integer = 4

    Public Const SERIAL_CONNECT_TIMEOUT_MIN As Integer = 0
    Public Const SERIAL_CONNECT_TIMEOUT_MAX As Integer = 300

    Public Const SIGN_BRIGHTNESS_MIN As Integer = 1
    Public Const SIGN_BIRGHTNESS_MAX As Integer = 12

    Public Const SIGN_RAW_MIN As Integer = 1
    Public Const SIGN_RAW_MAX As Integer = 3000

    Public Const SIGN_ECO_MINUTES_MIN As Integer = 0
    Public Const SIGN_ECO_MINUTES_MAX As Integer = 30

    Public Const COUNTDOWN_SECS_MIN As Integer = 1
    Public Const COUNTDOWN_SECS_MAX As Integer = 14400

    Public Const COUNTDOWN_INC_MIN As Integer = 60
    Public Const COUNTDOWN_INC_MAX As Integer = 300

    Public Const COUNTDOWN_NEG_ABS_MIN As Integer = 1
    Public Const COUNTDOWN_NEG_ABS_MAX As Integer = 3600

    Public Const COUNTDOWN_LOWER_MIN As Integer = 60
    Public Const COUNTDOWN_LOWER_MAX As Integer = 600

    Public Const COUNTDOWN_UPPER_MIN As Integer = 60
    Public Const COUNTDOWN_UPPER_MAX As Integer = 14400

    Public Const COUNTDOWN_WARN_MIN As Integer = 0
    Public Const COUNTDOWN_WARN_MAX As Integer = 3600

    Public Const COUNTUP_UPPER_MIN As Integer = 1
    Public Const COUNTUP_UPPER_MAX As Integer = 359999


    Public Const SW_CTRL_ABS_TIMEOUT_FLAG As Integer = 3

    Public Const SW_CTRL_ABS_TIMEOUT_MIN As Integer = 0
    Public Const SW_CTRL_ABS_TIMEOUT_MAX As Integer = 3600

    Public Const SW_CTRL_SILENCE_TIMEOUT_FLAG As Integer = 3

    Public Const SW_CTRL_SILENCE_TIMEOUT_MIN As Integer = 0
    Public Const SW_CTRL_SILENCE_TIMEOUT_MAX As Integer = 600

    Public Const UPI_PAGE_CODE_LENGTH_MIN As Integer = 0
    Public Const UPI_PAGE_CODE_LENGTH_MAX As Integer = 10

    Public Const UPI_PASS_CODE_LENGTH_MIN As Integer = 1
    Public Const UPI_PASS_CODE_LENGTH_MAX As Integer = 10

    Public Const UPI_PAGE_VOLUME_HIGH As Double = 2.218
    Public Const UPI_PAGE_VOLUME_LOW As Double = -10.0

    Public Const UPI_FWD_REPEAT_MIN As Integer = 0
    Public Const UPI_FWD_REPEAT_MAX As Integer = 5

    Public Const UPI_INTER_PAGE_DELAY_MIN As Integer = 1
    Public Const UPI_INTER_PAGE_DELAY_MAX As Integer = 10

    Public Const UPI_DTMF_DIGITS_MIN As Integer = 1
    Public Const UPI_DTMF_DIGITS_MAX As Integer = 11

    Public Const UPI_DTMF_DELAY_MIN As Integer = 0
    Public Const UPI_DTMF_DELAY_MAX As Integer = 20

    Public Const UPI_HOOK_DELAY_MIN As Integer = 250
    Public Const UPI_HOOK_DELAY_MAX As Integer = 10000

    Public Const VLAN_ID_MIN As Integer = 1
    Public Const VLAN_ID_MAX As Integer = 4094


    Public Const VLAN_LLDP_TIMEOUT_MIN As Integer = 30
    Public Const VLAN_LLDP_TIMEOUT_MAX As Integer = 1200

    Public Const IGMP_KA_INTERVAL_MIN As Integer = 1
    Public Const IGMP_KA_INTERVAL_MAX As Integer = 3600


    Public Const RCA_GAIN_MIN As Integer = 0
    Public Const RCA_GAIN_MAX As Integer = 9


    Public Const SW_RESEND_MAX_SECS As Integer = 120
    Public Const SW_RESEND_CHECK_MAX_SECS As Integer = 64800


    Public Const SW_BOOT_DELAY_OFF As Integer = 0
    Public Const SW_BOOT_DELAY_MIN As Integer = 1
    Public Const SW_BOOT_DELAY_MAX As Integer = 300

    Public Const SW_VALIDITY_DELAY_OFF As Integer = 0
    Public Const SW_VALIDITY_DELAY_MIN As Integer = 1
    Public Const SW_VALIDITY_DELAY_MAX As Integer = 30

    Public Const DHCP_TIMEOUT_MIN As Integer = 60
    Public Const DHCP_TIMEOUT_MAX As Integer = 1200

    Public Const WEB_TIMEOUT_MIN As Integer = 60
    Public Const WEB_TIMEOUT_MAX As Integer = 3600

    Public Const WEB_PASS_LEN_MIN As Integer = 4
    Public Const WEB_PASS_LEN_MAX As Integer = 19

    Public Const WIFI_SSID_LEN_MIN As Integer = 0
    Public Const WIFI_SSID_LEN_MAX As Integer = 32

    Public Const WIFI_PASS_LEN_MIN As Integer = 8
    Public Const WIFI_PASS_LEN_MAX As Integer = 63

    ' Relay Scheduling
    Public Const RELAY_SCHED_COMMENTS_LEN As Integer = 30
    Public Const RELAY_SCHED_DURATION_MAX As Integer = 86400
    Public Const RELAY_SCHED_DEF_NUM_EVENTS As Integer = 100


    Public Const SW_PRI_LO As String = "LO"
    Public Const SW_PRI_MED As String = "MED"
    Public Const SW_PRI_HI As String = "HI"

    Public Const SW_STATE_CLOSED As String = "CLOSED"
    Public Const SW_STATE_OPEN As String = "OPEN"
    Public Const SW_STATE_DISABLED As String = "DISABLED"
    Public Const SW_STATE_MOM_OPEN As String = "MOMOPEN"
    Public Const SW_STATE_MOM_CLOSED As String = "MOMCLOSED"


    Public Const SW_GROUP_HS_ENABLED As String = "ENABLED"
    Public Const SW_GROUP_HS_DISABLED As String = "DISABLED"

    Public Const RELAY_STATE_CLOSED As String = "CLOSED"
    Public Const RELAY_STATE_OPEN As String = "OPEN"
    Public Const RELAY_STATE_CLOSED_DIS As String = "CLOSED_DISABLED"
    Public Const RELAY_STATE_OPEN_DIS As String = "OPEN_DISABLED"
    Public Const RELAY_FOLLOW_OFF As String = "OFF"
    Public Const RELAY_BLINK_OPEN As String = "OPEN"
    Public Const RELAY_BLINK_CLOSED As String = "CLOSED"

    Public Const RELAY_BLINK_INTERVAL As Integer = 250
    Public Const RELAY_BLINK_MIN As Integer = 0
    Public Const RELAY_BLINK_MAX As Integer = 60000

    Public Const RELAY_MON_INTERVAL As Integer = 250
    Public Const RELAY_MON_MIN As Integer = 250
    Public Const RELAY_MON_MAX As Integer = 86400000

    Public Const SYSLOG_ENABLED As String = "ENABLED"
    Public Const SYSLOG_DISABLED As String = "DISABLED"

    Public Const MAX_BROAD_SUBNETS As Integer = 20

    Public Const MULTI_RELAY_CTL_MULTI As String = "MULTICAST"
    Public Const MULTI_RELAY_CTL_BROAD As String = "BROADCAST"
    Public Const MULTI_RELAY_CTL_BOTH As String = "MULTIBROAD"
    Public Const MULTI_RELAY_CTL_UNI As String = "UNICAST"

    Public Const ARPS_ENABLED As String = "ENABLED"
    Public Const ARPS_DISABLED As String = "DISABLED"
End Module
