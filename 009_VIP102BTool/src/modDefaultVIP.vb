'********************************************************************************************
'Project Name:RibbonTest
'File Name:	  modDefaultVIP.vb
'Description: Default Device Values
'Date	    Description
'05/10/13	Major database overhaul, added data layer
'********************************************************************************************
Option Strict On
''' <summary>
''' Supplies default values for the device configuration records in VoipDataAccess.DataItems, and
''' tests some of those records for still holding them. InitDefaults is overloaded once per record
''' type, so the argument's type picks the body. Each body overwrites the record's fields in place,
''' first with literals and DEF_ constants. Several bodies then replace a few fields with per-device
''' values from the shared DEVINFO table, when DEVINFO exists and accepts the device type. An
''' exception stops the assignments where it occurs, is written to Trace and is not rethrown, so the
''' caller gets back a partly reset record and no error. The HasDefault functions read fields back
''' and return False at the first one that differs, and SetDefaultLevel picks a sign brightness for
''' one hour of the day.
''' </summary>
Module modDefaultVIP

    ''' <summary>
    ''' Wi-Fi network name stored in a dbWiFi record only when that overload is called with
    ''' UseActive True; otherwise WiFiSSID starts empty. This text is not blank, so
    ''' HasDefaultSettings returns False for any record still holding it.
    ''' </summary>
    Public Const DEF_WIFI_ACTIVE_SSID As String = "NortavioSetup"
    ''' <summary>
    ''' Plain form of the matching Wi-Fi password. The dbWiFi overload passes it through
    ''' DataHelper.EncryptPasswdForDB and stores the returned value in WiFiPasswd, not this text.
    ''' </summary>
    Public Const DEF_WIFI_ACTIVE_PASSWD As String = "Nortavio123"
    ''' <summary>
    ''' Authentication type stored together with the active SSID and password; the non-active path
    ''' of the dbWiFi overload stores 0 instead.
    ''' </summary>
    Public Const DEF_WIFI_ACTIVE_AUTH_TYPE As VoipDeviceInfo.DeviceEnums.WiFiAuthTypes = VoipDeviceInfo.DeviceEnums.WiFiAuthTypes.WPA_WPA2_Personal

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Admin Settings
    '	
    '	Parameters:  Admin Props Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbAdminProps)

        ' The first failing property setter ends the assignments at that point. The Catch only
        ' traces the exception, so fields after the failing one keep whatever they held before the
        ' call. The same pattern wraps every overload below.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' DEF_RINGBACK_TIMEOUT is also the RingbackTimeout default in the dbHybridProps
            ' overload, so changing the constant moves both records' defaults together.
            dbItem.RingbackTimeout = DEF_RINGBACK_TIMEOUT     'seconds
            ' CodecType starts at 0 here, in the channel overload and in the hybrid overload,
            ' where the existing comment ties 0 to G711.
            dbItem.CodecType = 0

        Catch ex As Exception
            ' Writes the whole exception text, stack trace included, to the trace listeners and
            ' returns normally. The caller has no way to tell a partial reset from a complete one.
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Channel Settings
    '	
    '	Parameters:  Channel Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbChannel, ByVal DevType As Integer)

        ' Every field first gets a literal or DEF_ value. The DEVINFO block at the end then
        ' replaces CallTimer, IdleTimeout and PrivacyTone. Those three literals survive only when
        ' DEVINFO is Nothing or DevType fails IsValidDevice.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.Channel = 0
            dbItem.DialCode = ""
            dbItem.Description = ""
            dbItem.AutoDestination = ""
            dbItem.SecAutoDestination = ""
            dbItem.CIDName = ""
            dbItem.CIDNumber = ""
            dbItem.CodecType = 0
            dbItem.FwdBusy = ""
            dbItem.FwdNoAnswer = ""
            ' NumRings, DNDOverride and NoFwdTimeout come from DEF_ constants and are not touched
            ' by the DEVINFO block. Changing them means changing the constants, not this method.
            dbItem.NumRings = DEF_NUM_RINGS
            dbItem.VOX = False
            ' The five channel volumes here and the four tone volumes further down all start at 0.
            ' None of them is taken from DEVINFO.
            dbItem.RecVol = 0
            dbItem.XmtVol = 0
            dbItem.PageVol = 0
            dbItem.ExtRecVol = 0
            dbItem.ExtXmtVol = 0
            ' PrivacyTone, PreAnnounce and RingbackTone start enabled, while the other flags in
            ' this block start disabled. Of the three, only PrivacyTone may be replaced later from
            ' the device entry.
            dbItem.PrivacyTone = True
            dbItem.PreAnnounce = True
            dbItem.DNDOverride = DEF_DND_OVERRIDE
            dbItem.RingbackTone = True
            dbItem.IncompleteMsg = False
            dbItem.AuxInput = False
            dbItem.IdleTimeout = 0
            dbItem.CallTimer = 0
            dbItem.Supervised = False
            dbItem.OneWayFlag = False
            dbItem.LineOutFlag = False
            dbItem.AutoDTMF = ""
            dbItem.AutoAnswer = False
            dbItem.DisableSpeaker = False
            dbItem.HalfDuplex = False
            dbItem.SupLogMsg = ""
            dbItem.SupRptInterval = 0
            dbItem.SupExtDialCode = ""
            dbItem.SupTestTime = ""
            dbItem.AnalogFailover = False
            dbItem.NoFwdTimeout = DEF_NO_FWD_TIMEOUT
            dbItem.RingToneValue = 0
            dbItem.DTMFTone = False
            dbItem.ExtStatusEnabled = False
            dbItem.ExtStatusBankID = 0
            dbItem.StealthEnable = False
            dbItem.StealthPassword = ""
            dbItem.RingToneVolume = 0
            dbItem.RingbackVolume = 0
            dbItem.PrivacyVolume = 0
            dbItem.PreAnnVolume = 0

            ' Audio status reporting starts disabled, with an empty address and ID. Only its port
            ' gets a preset value, from DEF_AUDIO_STATUS_PORT.
            dbItem.AudioStatusEnabled = False
            dbItem.AudioStatusAddress = ""
            dbItem.AudioStatusPort = DEF_AUDIO_STATUS_PORT
            dbItem.AudioStatusExtID = ""

            dbItem.DisableCallQueue = False
            dbItem.SecondarySpeaker = False

            '************************************************************************************

            If Not DEVINFO Is Nothing Then
                ' DEVINFO(DevType) is read only after both the Nothing test and IsValidDevice
                ' pass. An unknown device type or a missing table therefore leaves the literals
                ' above in place and reads no entry.
                If DEVINFO.IsValidDevice(DevType) = True Then

                    ' These overrides must stay after the literal assignments; moved above them,
                    ' the literals would overwrite the per-device values. Example: a device entry
                    ' whose DefaultCallTimer is 120 leaves CallTimer at 120, while a DevType that
                    ' fails IsValidDevice leaves it at 0.
                    dbItem.CallTimer = DEVINFO(DevType).DefaultCallTimer
                    dbItem.IdleTimeout = DEVINFO(DevType).DefaultIdleTimeout
                    dbItem.PrivacyTone = DEVINFO(DevType).DefaultPrivacyTone

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Cistera settings
    '	
    '	Parameters:  Cistera Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbCistera)

        ' Integration starts disabled with an empty server name, and only the port is preset, from
        ' DEF_CISTERA_PORT.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.CistEnabled = False
            dbItem.CistServer = ""
            dbItem.CistPort = DEF_CISTERA_PORT
            ' CistVolume 50 is a literal, not a DEF_ constant, so this line is the only place that
            ' sets its default.
            dbItem.CistVolume = 50

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Clock GateWay settings
    '	
    '	Parameters:  Clock Gateway Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbClockGateway)

        ' Every enable flag in this overload starts True. The intervals, the NTP correction time,
        ' the LCD restore time and the sync interval come from DEF_ constants.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.NTPDaemon = True         'True=NTP, False=SNTP
            dbItem.DaytimeDaemon = True
            dbItem.PresenceEnable = True    'True=Enable
            dbItem.PresenceInterval = DEF_PRESENCE_INTERVAL     'Minutes
            dbItem.BCDEnable = True         'True=Enable
            dbItem.BCDInterval = DEF_BCD_INTERVAL
            dbItem.RS485Enable = True       'True=Enable
            dbItem.RS485Interval = DEF_RS485_INTERVAL
            dbItem.NTPCorrect = True        'True=Enable
            ' NTPHour and NTPMinutes use the same constants as the dbHybridProps overload, but
            ' there NTPCorrect starts False, while here it starts True.
            dbItem.NTPHour = DEF_NTP_HOUR
            dbItem.NTPMinutes = DEF_NTP_MINUTES
            dbItem.LCDTimeFormat = 0
            dbItem.RestoreLCD = DEF_RESTORE_LCD_SECS
            dbItem.NTPSynchInt = DEF_NTP_SYNCH_INTERVAL
            ' The daylight-saving rule is kept as text: a dotted date string and a four-digit time
            ' string for the start, and the same shape for the end. Both times are "0200", and
            ' DSTTimeOffset below comes from DEF_DST_TIME_OFFSET.
            dbItem.DSTStartDate = "3.2.0"
            dbItem.DSTStartTime = "0200"
            dbItem.DSTEndDate = "11.1.0"
            dbItem.DSTEndTime = "0200"
            dbItem.DSTTimeOffset = DEF_DST_TIME_OFFSET

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Clock Info settings
    '	
    '	Parameters:  Clock Info Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbClockInfo)

        ' Server mode starts off, and both NTP rates come from DEF_ constants.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.ServerMode = False
            dbItem.NTPRate = DEF_NTP_RATE   'Seconds
            dbItem.NTPErrorRate = DEF_NTP_ERROR_RATE

            ' The multicast control and monitor endpoints both start as the unspecified IPv4
            ' address with port 0. DynNtpSetting is also left off.
            dbItem.MCastCtlAddr = "0.0.0.0"
            dbItem.MCastCtlPort = 0
            dbItem.MonitorAddr = "0.0.0.0"
            dbItem.MonitorPort = 0

            dbItem.DynNtpSetting = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Countdown Settings
    '	
    '	Parameters:  Countdown Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 03/01/13
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbCountdown)

        ' Countdown and count-up defaults, with two values from DEF_ constants: the countdown
        ' priority and the count-up maximum.
        Try

            '************************************************************************************

            dbItem.MacNum = ""

            ' 900 seconds lies inside the 60 to 3600 window set by DownMinimum and DownMaximum,
            ' and it is 15 steps of the 60-second DownIncrement. Stepping down from it reaches the
            ' 60-second minimum after 14 steps (900 − 14 × 60 = 60).
            dbItem.DownSeconds = 900
            dbItem.DownIncrement = 60
            dbItem.DownMinimum = 60
            dbItem.DownMaximum = 3600
            dbItem.DownGoNegative = False
            ' DownMaxNegative is preset to -10 while DownGoNegative starts False. The two fields
            ' are set independently, and the negative limit is stored either way.
            dbItem.DownMaxNegative = -10
            dbItem.DownWarn = 0
            dbItem.DownVerbosity = 0
            dbItem.DownBuzzZero = False

            ' Priority comes from DEF_COUNTDOWN_PRIORITY and the count-up ceiling from
            ' DEF_COUNTUP_MAX, with roll-over disabled.
            dbItem.DownPriority = DEF_COUNTDOWN_PRIORITY

            dbItem.CountUpMax = DEF_COUNTUP_MAX
            dbItem.CountUpRoll = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Day Night Start times
    '	
    '	Parameters:  DayNightTime Settings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbDayNightTime, ByVal DayIndex As Integer)

        ' The caller supplies DayIndex; whether the weekday or the weekend constants apply is
        ' decided from the record itself through IsWeekend.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' DayIndex is stored before IsWeekend is read, so the branch below tests the record as
            ' updated for this call rather than the index it held before.
            dbItem.DayIndex = DayIndex

            If dbItem.IsWeekend = True Then

                ' The weekend branch uses the four DEF_WKND_ constants for the day and night start
                ' times, given as hours and minutes.
                dbItem.DayHour = DEF_WKND_DAY_HOUR
                dbItem.DayMins = DEF_WKND_DAY_MINS
                dbItem.NightHour = DEF_WKND_NIGHT_HOUR
                dbItem.NightMins = DEF_WKND_NIGHT_MINS

            Else

                ' Any record for which IsWeekend is False gets the four DEF_WEEK_ constants.
                dbItem.DayHour = DEF_WEEK_DAY_HOUR
                dbItem.DayMins = DEF_WEEK_DAY_MINS
                dbItem.NightHour = DEF_WEEK_NIGHT_HOUR
                dbItem.NightMins = DEF_WEEK_NIGHT_MINS

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default SuperVision Properties
    '	
    '	Parameters:  Dev Super Properties Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/31/13
    '************************************************************************************
    Sub InitDefaults(dbItem As VoipDataAccess.DataItems.dbDevSuperProps, ByVal FeatSet As VoipDeviceInfo.FeatureSet)

        ' Supervision defaults. SuperMode depends on the optional FeatSet argument; every other
        ' field is fixed.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Supervision starts disabled in mode 0. The feature test below is the only path in
            ' this overload that produces another mode.
            dbItem.SuperEnabled = False
            dbItem.SuperMode = 0

            ' FailThreshold 2 is a literal; the dbRelay overload starts its own FailThreshold at
            ' 0.
            dbItem.FailThreshold = 2

            ' The syslog and summary message texts are filled in even though SyslogErrors and
            ' SyslogSummary both start False, so the texts are present if either option is
            ' switched on.
            dbItem.SyslogErrors = False
            dbItem.SyslogFailMsg = "HEARTBEAT ERROR from"
            dbItem.SyslogPassMsg = "HEARTBEAT RESTORED to"

            dbItem.SyslogSummary = False
            dbItem.SummaryFailMsg = "HEARTBEAT FAILED:"
            dbItem.SummaryPassMsg = "HEARTBEAT GOOD:"

            '************************************************************************************

            If Not FeatSet Is Nothing Then
                ' SuperMode becomes 1 only when the feature set supports DevSuper_Main and
                ' DevSuper_CodeMode but not DevSuper_IPMode. A Nothing FeatSet, or any other combination,
                ' keeps the 0 set above.
                If FeatSet.Supports(VoipDeviceInfo.DeviceEnums.FeatureTypes.DevSuper_Main) = True Then
                    If FeatSet.Supports(VoipDeviceInfo.DeviceEnums.FeatureTypes.DevSuper_IPMode) = False Then
                        If FeatSet.Supports(VoipDeviceInfo.DeviceEnums.FeatureTypes.DevSuper_CodeMode) = True Then
                            dbItem.SuperMode = 1
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Email Properties
    '	
    '	Parameters:  Email Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/31/13
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbEmail)

        ' Email starts without SSL, with the port from DEF_EMAIL_PORT, and with every server,
        ' destination and contact string empty.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.UseSSL = False
            dbItem.EmailServer = ""
            dbItem.EmailPort = DEF_EMAIL_PORT
            dbItem.Dest1 = ""
            dbItem.Dest2 = ""

            ' Installation, location and contact details all start as empty strings, not Nothing.
            dbItem.Installation = ""
            dbItem.Location = ""
            dbItem.ContactEmail = ""
            dbItem.ContactPhone = ""
            dbItem.ContactName = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Encryption Record
    '	
    '	Parameters:  Encryption Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 10/04/18
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbEncryptComms, ByVal MacNum As String, ByVal RecType As VoipDeviceInfo.DeviceEnums.EncryptRecTypes)

        ' Unlike most overloads in this module, this one receives MacNum from the caller.
        Try

            '************************************************************************************

            dbItem.MacNum = MacNum
            ' MacNum and RecType come from the arguments, so the record leaves this method tied to
            ' the given device and record type instead of having MacNum cleared.
            dbItem.RecType = RecType
            ' EncryptFlag starts False while EncryptAudio starts True, and the key starts as
            ' String.Empty. The three fields are set independently of each other.
            dbItem.EncryptFlag = False
            dbItem.EncryptAudio = True
            dbItem.EncryptKey = String.Empty

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Factory Properties
    '	
    '	Parameters:  Factory Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbFactory)

        ' Factory description of the hardware: every count starts at 0 and every tag string starts
        ' empty.
        Try

            '************************************************************************************

            dbItem.MacNum = ""

            dbItem.Model = ""
            dbItem.Channels = 0
            dbItem.Inputs = 0
            dbItem.Relays = 0
            dbItem.VirtRelays = 0
            dbItem.AuxInputs = 0
            dbItem.SerialPorts = 0
            dbItem.Flashers = 0
            dbItem.InputChannels = 0
            ' InputConfig 255 is the same value that the dbInputChannel and dbProperties overloads
            ' label No Supervision.
            dbItem.InputConfig = 255

            ' Firmware and platform tags start empty and HasScriptTag starts False, in line with
            ' the empty UpgradeScript.
            dbItem.FirmwareTag = ""
            dbItem.PlatformRev = ""
            dbItem.PlatformTag = ""
            dbItem.UpgradeScript = ""
            dbItem.HasScriptTag = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Flasher Settings
    '	
    '	Parameters:  Flasher Settings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbFlasher, ByVal FlashStyle As VoipDeviceInfo.DeviceEnums.FlashStyles)

        ' Flasher defaults: the page flags depend on the FlashStyle argument, and every other
        ' field is fixed.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.FlashNum = 0
            ' TextPage and AudioPage are not literals; the shared DeviceInfo functions derive them
            ' from FlashStyle. Two flashers of different styles can therefore start with different
            ' page flags.
            dbItem.TextPage = VoipDeviceInfo.DeviceInfo.CanFlashText(FlashStyle)
            dbItem.AudioPage = VoipDeviceInfo.DeviceInfo.CanFlashAudio(FlashStyle)
            ' Both priorities start at 0, and group use and call flashing start off, whatever the
            ' style.
            dbItem.TextPriority = 0
            dbItem.AudioPriority = 0
            dbItem.UseGroups = False
            dbItem.FlashOnCalls = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Main IC Settings
    '	
    '	Parameters:  Main IC Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbICMain, ByVal NtpOnly As Boolean)

        ' Main controller defaults. NtpOnly is the only input that changes the result.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.ICEnabled = False

            ' NtpOnly is inverted into UseServerTime: True gives False, and False gives True. Any
            ' other field is unaffected by the argument.
            If NtpOnly = True Then
                dbItem.UseServerTime = False
            Else
                dbItem.UseServerTime = True
            End If

            ' All override options start off, and every server address starts empty.
            dbItem.RegOverride = False

            dbItem.SlpOverride = False
            dbItem.DNSSrvSelected = False
            dbItem.DNSPrimarySrvr = ""
            dbItem.SlpSrvr = ""
            dbItem.TftpSrvr = ""

            ' RegIntervalSec 300 is five minutes. CapKeepAlive 2, ICFont 1, ICColor 1 and
            ' HighPriorityLevel 50 are literals, and RtpTimeout comes from DEF_IC_RTP_TIMEOUT.
            dbItem.RegIntervalSec = 300
            dbItem.CapKeepAlive = 2
            dbItem.ConfigSIP = False
            dbItem.RtpTimeout = DEF_IC_RTP_TIMEOUT
            dbItem.ICFont = 1
            dbItem.ICColor = 1
            dbItem.UsePriorityColor = False
            dbItem.HighPriorityLevel = 50

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Hardware Settings
    '	
    '	Parameters:  Hardware Settings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbHWSettings)

        ' Hardware settings. The only non-literal is PageSource, from DEF_HW_PAGE_SOURCE; the
        ' destination, both timeouts and both volumes start at 0.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.PageSource = DEF_HW_PAGE_SOURCE
            dbItem.PageDest = 0
            dbItem.AbsoluteTimeout = 0
            dbItem.SilenceTimeout = 0
            dbItem.MusicVolume = 0
            dbItem.AlertVolume = 0

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Hybrid Input Settings
    '	
    '	Parameters:  Hybrid Input Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/25/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbHybridInput, ByVal InputStyle As VoipDeviceInfo.DeviceEnums.InputStyles)

        ' Hybrid input defaults. The InputStyle argument selects a branch, but the result is the
        ' same for every style.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Input and relay numbers start at 0, and the group and system-time strings start
            ' empty.
            dbItem.InputNum = 0
            dbItem.GroupID = ""
            dbItem.RelayNum = 0
            dbItem.SetSysTime = ""

            ' Each listed style and Case Else assign InputFunction 0, so the stored value does not
            ' depend on InputStyle. A style-specific default would be added in its own Case.
            Select Case InputStyle

                Case VoipDeviceInfo.DeviceEnums.InputStyles.HybridCPU
                    dbItem.InputFunction = 0        'Phone Redirect

                Case VoipDeviceInfo.DeviceEnums.InputStyles.HybridAdmin
                    dbItem.InputFunction = 0        'Phone Redirect

                Case VoipDeviceInfo.DeviceEnums.InputStyles.ClockGW
                    dbItem.InputFunction = 0        'Phone Redirect

                ' Case Else also catches any InputStyle value not named above, including numbers
                ' outside the enum.
                Case Else       '(VoipDeviceInfo.DeviceEnums.InputStyles.EmergencyAudioInput)
                    dbItem.InputFunction = 0        'Phone Redirect

            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Hybrid Properties
    '	
    '	Parameters:  Hybrid Props Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbHybridProps, ByVal DevType As Integer)

        ' Hybrid property defaults. After the fixed fields are set, the method calls InitEmergXfer
        ' for the transfer fields and then applies the DEVINFO override for DirectCtrlSense.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.AccessDialCode = ""
            dbItem.DetectCardFaults = False
            dbItem.CrossPointsReset = True          'True=Enable
            dbItem.ConfirmationTone = True          'True=Enable
            dbItem.OWPreAnnounce = False

            ' Switch-fail notification starts on. Both timeouts come from DEF_ constants, and
            ' RingbackTimeout shares its constant with the dbAdminProps overload.
            dbItem.SwitchFailNotify = True
            dbItem.RingbackTimeout = DEF_RINGBACK_TIMEOUT             'Seconds
            dbItem.QueueTimeout = DEF_QUEUE_TIMEOUT                'Seconds

            ' Digital correction starts on and NTP correction starts off. This is the reverse of
            ' the clock gateway overload, which starts NTPCorrect True with the same hour and
            ' minute constants.
            dbItem.DigitalCorrect = True            'True=Enable
            dbItem.DigitalInterval = DEF_DIGITAL_INTERVAL              'Minutes
            dbItem.NTPCorrect = False               'True=Enable
            dbItem.NTPHour = DEF_NTP_HOUR
            dbItem.NTPMinutes = DEF_NTP_MINUTES

            ' FirstAutoCode is stored as the text "101", not as a number, and code conflicts start
            ' disallowed.
            dbItem.AutoNumType = 0                  'PAGES
            dbItem.FirstAutoCode = "101"
            dbItem.AllowCodeConflicts = False

            ' DirectCtrlSense gets DEF_DIRECT_CTRL_SENSE here and may be replaced by the device
            ' entry at the end of the method.
            dbItem.MicVOX = False
            dbItem.DirectCtrlSense = DEF_DIRECT_CTRL_SENSE
            dbItem.SilencePeriod = DEF_SILENCE_PERIOD              'mS = 325 is 1/3 second

            ' Both emergency levels start at 40; the dbUPIProps overload starts PotsPriority at
            ' 35.
            dbItem.EmergLevel = 40                  'Emergency Source Priority
            dbItem.EmergRelayLevel = 40
            dbItem.SignGroup = ""

            ' The application server address starts empty with port 0.
            dbItem.AppServerAddr = ""
            dbItem.AppServerPort = 0

            dbItem.CodecType = 0    'G711 = PCM

            '************************************************************************************

            InitEmergXfer(dbItem)

            '************************************************************************************

            If Not DEVINFO Is Nothing Then
                ' InitEmergXfer catches its own exceptions, so a failure inside it is traced and
                ' does not stop this override. A valid device's DefaultDirectCtrlSense replaces
                ' the constant set earlier.
                If DEVINFO.IsValidDevice(DevType) = True Then

                    dbItem.DirectCtrlSense = DEVINFO(DevType).DefaultDirectCtrlSense

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitEmergXfer
    '	
    '	Description:
    '       Sets Default Emergency Page Transfer
    '       settings
    '	
    '	Parameters:  HybridProps Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 11/30/17          Break Inits up for transfer
    '************************************************************************************
    Sub InitEmergXfer(ByVal dbItem As VoipDataAccess.DataItems.dbHybridProps)

        ' Kept separate from the hybrid InitDefaults so the emergency-transfer fields can be reset
        ' alone. The dbHybridProps overload also calls it, so a full hybrid reset includes these
        ' values.
        Try

            '************************************************************************************

            dbItem.EmergXferPage = False
            ' The transfer starts disabled with no group; the timeout is preset from
            ' DEF_EMERG_XFER_TIMEOUT.
            dbItem.EmergXferGroup = ""
            dbItem.EmergXferTimeout = DEF_EMERG_XFER_TIMEOUT

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default IGMP Settings
    '	
    '	Parameters:  IGMP Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbIGMP)

        ' IGMP keep-alive starts disabled, with its interval and port from DEF_ constants.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.KAEnabled = False    'True=On
            dbItem.KAInterval = DEF_IGMP_KA_INTERVAL      'Seconds
            dbItem.KAPort = DEF_IGMP_KA_PORT

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Input Channel Settings
    '	
    '	Parameters:  Input Channel Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbInputChannel, ByVal BaseIndex As Integer, ByVal NumAudioChannels As Integer)

        ' Input block defaults: the clamped BaseIndex and the audio channel count decide which
        ' channel the block is linked to.
        Try

            '************************************************************************************

            If BaseIndex < 0 Then BaseIndex = 0

            dbItem.MacNum = ""
            ' BaseIndex was clamped just above before being stored; for example, -3 is stored as
            ' 0.
            dbItem.BaseIndex = BaseIndex

            ' Channel follows BaseIndex only while an audio channel with that index exists. With
            ' NumAudioChannels 4, BaseIndex 2 gives Channel 2 and BaseIndex 5 gives Channel 0.
            ' With NumAudioChannels 0 or below, every block gets Channel 0.
            If BaseIndex < NumAudioChannels Then
                dbItem.Channel = BaseIndex
            Else        'No Audio Associated with this Block
                dbItem.Channel = 0
            End If

            ' Supervision starts off, with empty log and dial-code text and a report interval of
            ' 0.
            dbItem.Supervised = False    'True=On
            dbItem.InputConfig = 255     'No Supervision
            dbItem.SupLogMsg = ""
            dbItem.SupRptInterval = 0
            dbItem.SupExtDialCode = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Input Settings
    '	
    '	Parameters:  Input Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 02/28/12
    ' 09/01/13  6 digit SignedAudio Codes allowed
    '           Change SignedAudio VPH Suffix to $ - for VIP Sidewinder
    ' 09/20/16  SIP Active Time Default to 5 seconds
    ' 07/19/17  SipFwdRequest field for FwdRequest Events
    ' 03/20/18  Default Validity Delay
    ' 11/05/18  Default IgnoreBoot option
    ' 12/18/18  Default DND stuff
    ' 06/28/19  Media Server Settings
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbInput, ByVal InputFuncDefault As Integer)

        ' InputFunction is the only caller-chosen value; every other field of the input is a
        ' literal.
        Try

            '************************************************************************************
            dbItem.MacNum = ""
            ' BaseIndex, InputNum and Channel start at 0, so the caller positions the input
            ' afterwards.
            dbItem.BaseIndex = 0
            dbItem.InputNum = 0
            dbItem.Channel = 0
            dbItem.InputType = 1    'Standard Contacts
            dbItem.InputFunction = InputFuncDefault
            dbItem.DestCode = ""
            dbItem.SyslogMsg = ""

            ' The validation and SIP code pairs all start as empty strings.
            dbItem.ValAuto = ""
            dbItem.ValSec = ""

            dbItem.SIPAuto = ""
            dbItem.SIPSec = ""

            ' Led 0 pairs with ToolFlag 255 and access level 2, per the existing comments.
            dbItem.Led = 0
            dbItem.ToolFlag = 255       'None on On False Transition
            dbItem.AccessLevel = 2      'Regular Page
            dbItem.Supervised = False   'True=On
            dbItem.AutoLink = False     'True=On

            ' Night access matches day access at level 2, auto-answer starts on and voice announce
            ' starts off.
            dbItem.AccessNight = 2          'Regular Page Night
            dbItem.AutoAnswer = True        'Enabled 
            dbItem.VoiceAnnounce = False    'Disabled
            dbItem.LockMsg = ""

            dbItem.StrobeGroup = ""
            dbItem.StrobeDuration = 0

            ' Later additions (cancel, forward request, validity delay, boot handling, DND and
            ' media server) all start off, at 0 or empty, so existing behaviour does not change
            ' unless they are set.
            dbItem.AllowCancel = False

            dbItem.SIPFwdRequest = ""

            dbItem.ValidityDelay = 0

            dbItem.IgnoreBoot = False

            dbItem.DNDPriority = 0
            dbItem.DNDDuration = 0
            dbItem.DNDNotify = 0

            ' The media-server fields start empty, with protocol 0 and validation off.
            dbItem.SMAddress = ""
            dbItem.SMToken = ""
            dbItem.SMPlaylist = ""
            dbItem.SMProtocol = 0
            dbItem.SMValidate = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Input848 Settings
    '	
    '	Parameters:  Input Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 03/28/14
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbInput848)

        ' Input848 defaults. Several state fields are text tokens rather than enums, and only
        ' BootDelay comes from a DEF_ constant.
        Try

            '************************************************************************************
            dbItem.MacNum = ""
            dbItem.InputNum = 0

            dbItem.Description = ""
            ' Priority and SendState are stored as the text tokens "LO" and "CLOSED", not as enum
            ' values, and group handshake starts on.
            dbItem.Priority = "LO"
            dbItem.SendState = "CLOSED"
            dbItem.GroupHandshake = True
            dbItem.DestCode = ""
            dbItem.DestRelay = 0
            dbItem.DestGroup = False
            ' DestFormat starts Unknown, in line with the empty DestCode, relay 0 and DestGroup
            ' False.
            dbItem.DestFormat = VoipDeviceInfo.DeviceEnums.CodeMapFormats.Unknown
            ' Resend interval 30 with ResendCheck 0; no unit is stated in this code.
            dbItem.ResendInterval = 30
            dbItem.ResendCheck = 0

            dbItem.BootDelay = DEF_SW_BOOT_DELAY

            dbItem.ValidityDelay = 0

            ' Activation times of 5, 5 and 0 for SIP, VPH and BASE, with control and deactivate
            ' modes 0. These are the same values the dbRelay848 overload assigns.
            dbItem.SIPActiveTime = 5
            dbItem.VPHActiveTime = 5
            dbItem.BaseActiveTime = 0
            dbItem.CtlMode = 0
            dbItem.DeactivateMode = 0

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default LED Controller Settings
    '	
    '	Parameters:  LED Summary Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbLedCtrl)

        ' LED controller: the two fault indicators both start at 0, which the existing comments
        ' label OFF.
        Try

            '************************************************************************************

            dbItem.MacNum = ""                  'dbControls.xx
            dbItem.SpeakerFault = 0             'OFF
            dbItem.LineFault = 0                'OFF

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default MQTT Settings
    '	
    '	Parameters:  MQTT Settings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbMQTT)

        ' MQTT starts disabled, with an empty server, credentials, topic and area; only MQTTPort
        ' is preset, from DEF_MQTT_PORT.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.MQTTEnabled = False
            dbItem.MQTTServer = ""
            dbItem.MQTTPort = DEF_MQTT_PORT

            dbItem.UserName = ""
            dbItem.Passwd = ""

            dbItem.Topic = ""
            dbItem.AreaID = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Network and Proxy Options
    '	
    '	Parameters:  Net Option Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12  
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbNetOption)

        ' No MacNum assignment appears in this overload; it starts with the network port constant.
        Try

            '************************************************************************************

            dbItem.NetworkPort = DEF_NET_SETUPPORT
            ' The control address and the debug multicast address are fixed dotted strings, while
            ' every port comes from a DEF_NET_ constant.
            dbItem.ControlAddress = "239.1.1.2"
            dbItem.TTL = DEF_NET_TTL
            dbItem.MulticastScan = True
            ' MaxThreads 20 and FTPMode 0 are literals, and multicast scanning starts on.
            dbItem.MaxThreads = 20
            dbItem.FTPMode = 0

            ' IncSecPort and IncRouterPort start False alongside the ports they refer to.
            dbItem.SecNetworkPort = DEF_NET_SEC_SETUPPORT
            dbItem.IncSecPort = False

            dbItem.DebugMcast = "239.1.1.5"     'Non-Permanent IP
            dbItem.DebugPort = DEF_NET_DEBUG_PORT
            dbItem.RouterPort = DEF_NET_ROUTER_PORT
            dbItem.IncRouterPort = False

            ' All four connect timeouts (FTP, SSH, SCP and SFTP) start at 0.
            dbItem.FTPConnectSeconds = 0
            dbItem.SSHConnectSeconds = 0
            dbItem.SCPConnectSeconds = 0
            dbItem.SFTPConnectSeconds = 0

            '************************************************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Nortel Page Timer Settings
    '	
    '	Parameters:  Nortel Props Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 02/09/15
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbNortelProps)

        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' PageTimer is a literal 20, not a DEF_ constant.
            dbItem.PageTimer = 20       'Sceonds

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Polycom Conference Phone Notification Settings
    '	
    '	Parameters:  Polycom Phone Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 11/09/13
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbPolycom)

        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Notification starts disabled even though the multicast address and port below are
            ' preset.
            dbItem.PolyEnabled = False

            dbItem.PolyMCast = "224.0.1.116" '<- this is the default for the Polycom phones
            dbItem.PolyPort = DEF_POLYCOM_PORT           '<- this is the default for the Polycom phones

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Program Properties
    '	
    '	Parameters:  Properties Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    ' 06/26/13  GlobalPageVol to -35 to -60.5dB
    ' 03/20/17  Option to disable Page Volume Priority Override
    ' 12/11/17  UT200 on Hitachi uses higher THreshold
    ' 01/30/19  MulticastLoopBlocking Setting
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbProperties)

        ' Program-wide property defaults. Timing values come from DEF_TB_ constants, and the time
        ' zone fields are set as a consistent pair.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Logging level 0 and time zone index 0.
            dbItem.LogLevel = 0

            dbItem.BoxTimeZone = 0

            ' -300 minutes agrees with HoursOffset -5 and MinsOffset 0 set below: -5 × 60 + 0 =
            ' -300. Changing one form without the other leaves the record inconsistent.
            dbItem.TimeOffset = -300    'TimeZoneOffset in minutes. For VT, -11:15 to +13:45

            dbItem.UseDST = True


            ' Pre- and post-delays are literals (500 and 250 ms), while door time, hold time,
            ' threshold and transmit delay come from DEF_TB_ constants.
            dbItem.PreDelay = 500       'Milliseconds
            dbItem.PostDelay = 250      'Milliseconds
            dbItem.DoorTime = DEF_TB_DOORTIME         'Seconds
            dbItem.HoldTime = DEF_TB_HOLDTIME        'Seconds
            dbItem.Threshold = DEF_TB_THRESHOLD     'MilliSeconds from a T6/T11 Contact
            dbItem.XmtDelay = DEF_TB_XMTDELAY        'Milliseconds

            dbItem.SIPTrunk = False
            dbItem.Fmt24Hour = False

            ' Relay control 0, per the existing comment, means soft control rather than hardware
            ' IO.
            dbItem.RelayCtl = 0         '0=Soft Control not Hardware IO


            ' SIP and GMCast both start active.
            dbItem.SIPActive = True
            dbItem.GMCastActive = True

            dbItem.HoursOffset = -5
            dbItem.MinsOffset = 0
            dbItem.PosixString = ""

            ' InputConfig 255 is the same value used by the factory and input channel overloads.
            dbItem.InputConfig = 255        'No Supervision

            dbItem.SIPTransport = 0     'UDP

            dbItem.GfSupervision = False    'Disabled

            '************************************************************************************

            dbItem.GfSupLogMsg = ""
            ' Global supervision messaging starts empty with a 0 report interval, matching
            ' GfSupervision False.
            dbItem.GfSupRptInterval = 0
            dbItem.GfSupExtDialCode = ""

            ' The speaker type, page override, output filter, certificate and external status
            ' fields all start at 0, False or empty.
            dbItem.SpeakerType = 0

            dbItem.DisablePageOverride = False

            dbItem.OutputFilter = 0

            dbItem.SIPDevCert = ""

            dbItem.ExtStatusEnabled = False
            dbItem.ExtStatusBankID = 0

            ' GlobalPageVol starts at 0 and multicast loop blocking starts off.
            dbItem.GlobalPageVol = 0

            dbItem.MCLoopBlocking = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default RCA Properties
    ' Date      By      Reason
    ' 11/21/13          Initial Creation
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbRCAProps)

        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Netmask and gateway reuse start off, so the record does not take over the main
            ' interface's values by default.
            dbItem.UseMainNetMask = False
            dbItem.UseMainGateway = False

            ' The control and one-way multicast addresses are fixed strings, and every port comes
            ' from a DEF_RCA_ constant.
            dbItem.RcaCtlMcast = "239.59.1.10"
            dbItem.RcaCtlPort = DEF_RCA_CTL_PORT

            dbItem.RcaScanPort = DEF_RCA_SCAN_PORT
            dbItem.OWMcast = "239.59.1.2"
            dbItem.OWPort = DEF_RCA_OW_PORT
            dbItem.HFPort = DEF_RCA_HF_PORT

            dbItem.PreAnnLen = DEF_RCA_PRE_ANN_LEN

            ' The hands-free gains are 6 in every direction except from the speaker, which is 2.
            dbItem.HFGainToSpkr = 6
            dbItem.HFGainFromSpkr = 2
            dbItem.HFGainPrivacy = 6
            dbItem.HFGainPreAnn = 6
            dbItem.HFGainConf = 6

            ' Both one-way gains start at 4.
            dbItem.OWGainToSpkr = 4
            dbItem.OWGainPreAnn = 4

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Relay Settings
    '	
    '	Parameters:  RelaySettings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12	
    '   VIP-Rackmount prms4
    ' 05/08/13  Relay Schedule Enable
    ' 02/24/14            Don't Set default RelayFunction from DEVINFO
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbRelay, ByVal RelayStyle As VoipDeviceInfo.DeviceEnums.RelayStyles, ByVal RelayFuncDefault As Integer)

        ' Relay defaults: RelayFunction comes from the caller, RelayStyle is tested, and every
        ' other field is fixed.
        Try

            '************************************************************************************

            dbItem.MacNum = ""      'dbControls.xx
            dbItem.RelayNum = 0     'PRMS-

            dbItem.Channel = 0

            dbItem.RelayType = 0    'Form C Momentary         
            ' RelayFunction is the only caller-supplied value in the record.
            dbItem.RelayFunction = RelayFuncDefault

            ' The failure threshold, notify delay and door time start at 0, and the description
            ' and tone start empty.
            dbItem.FailThreshold = 0
            dbItem.Description = ""

            dbItem.NotifyDelay = 0

            dbItem.RelayTone = ""
            dbItem.DoorTime = 0

            ' Both branches assign ClockType 0, so RelayStyle does not change the result; the
            ' HybridAdmin/ClockGW test marks where a style-specific clock type would go.
            If RelayStyle = VoipDeviceInfo.DeviceEnums.RelayStyles.HybridAdmin Or RelayStyle = VoipDeviceInfo.DeviceEnums.RelayStyles.ClockGW Then
                dbItem.ClockType = 0    '8 Hr PM-1 Hr PM-Normal                    
            Else
                dbItem.ClockType = 0
            End If
            ' The pulse time and duration all start at 0.
            dbItem.PulseHour = 0
            dbItem.PulseMins = 0
            dbItem.PulseSecs = 0
            dbItem.PulseDuration = 0

            ' The schedule starts off. LowerPriority 0 and UpperPriority 99 span the same 0 to 99
            ' range that the dbThreatLevel overload uses.
            dbItem.ScheduleEnable = False
            dbItem.LowerPriority = 0
            dbItem.UpperPriority = 99

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Relay Settings
    '	
    '	Parameters:  Relay802Settings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 08/10/12
    '    VIP-84x relays
    ' 09/17/15  Blink Rate added 
    ' 03/06/18  Activate and Deactivate Times SIP, VPH and BASE
    ' 06/13/18  DeactivateMode Setting
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbRelay848)

        ' Relay848 defaults: text state tokens plus the same activation timing as the Input848
        ' overload.
        Try

            '************************************************************************************
            dbItem.MacNum = ""
            dbItem.RelayNum = 0

            dbItem.Description = ""
            ' DefState, FollowCode and BlinkOn are stored as the text tokens "OPEN", "OFF" and
            ' "CLOSED", not as enum values.
            dbItem.DefState = "OPEN"
            dbItem.FollowCode = "OFF"
            dbItem.FollowRelay = 0
            dbItem.FollowFormat = VoipDeviceInfo.DeviceEnums.CodeMapFormats.Unknown
            ' MonitorInterval 250 with BlinkRate 0; FollowFormat starts Unknown, in line with
            ' FollowCode "OFF" and FollowRelay 0.
            dbItem.MonitorInterval = 250
            dbItem.BlinkRate = 0
            dbItem.BlinkOn = "CLOSED"

            ' SIP 5, VPH 5 and BASE 0 match the Input848 overload, so inputs and relays of that
            ' family start with the same timing.
            dbItem.SIPActiveTime = 5
            dbItem.VPHActiveTime = 5
            dbItem.BaseActiveTime = 0
            dbItem.CtlMode = 0
            dbItem.DeactivateMode = 0

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Serial Port Settings
    '	
    '	Parameters:  Serial Port Settings Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSerialProps, ByVal PortNum As Integer)

        ' Serial port defaults. PortNum is clamped at 0 and then used for both the stored port
        ' number and the data port.
        Try

            '************************************************************************************

            If PortNum < 0 Then PortNum = 0

            dbItem.MacNum = ""
            ' PortNum was clamped just above, so -1 is stored as 0.
            dbItem.PortNum = PortNum
            ' Baud rate, stop bits and data bits come from DEF_SERIAL_ constants; parity and flow
            ' control are literal 0.
            dbItem.BaudRate = DEF_SERIAL_BAUD_RATE
            dbItem.StopBits = DEF_SERIAL_STOP_BITS         'OneStopBit
            dbItem.Parity = 0           'No Parity
            dbItem.DataBits = DEF_SERIAL_DATA_BITS
            dbItem.FlowControl = 0      'No Flow Control
            dbItem.TcpCtrlPort = 4001   '+ BlockIndex (Incremented by .net Code)
            ' With PortNum 0 the data port is 4002, and with PortNum 2 it is 4004. The control
            ' port is 4001 for every port number.
            dbItem.TcpDataPort = 4002 + PortNum  '+ BlockIndex (Incremented by .net Code)
            dbItem.MaxConnections = 4   'Max Connections allowed for each TCP/IP serial Port
            dbItem.ConnectionTimeout = 0    'No Timeout

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Sign Settings
    '	
    '	Parameters:  Sign Properties Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSign, ByVal MaxBrightAllowed As Integer)

        ' Sign defaults. MaxBrightAllowed caps the two brightness bounds, and every other field is
        ' fixed or from a DEF_SIGN_ constant.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.ClockColor = 1               'Green
            dbItem.ClockFormat = 11             'hh:mm
            ' Both bounds are capped by MaxBrightAllowed: 8 gives Min 3 and Max 8, 2 gives 2 and
            ' 2, and 20 gives 3 and 12. No lower clamp is applied, so a negative cap is stored as
            ' it is.
            dbItem.MinBrightness = Math.Min(3, MaxBrightAllowed)
            dbItem.MaxBrightness = Math.Min(12, MaxBrightAllowed)
            ' The raw light-sensor limits come from DEF_SIGN_ constants, and the light reading is
            ' not ignored by default.
            dbItem.LowRaw = DEF_SIGN_LOW_RAW                   'VIP-200/-Rackmount
            dbItem.HighRaw = DEF_SIGN_HIGH_RAW
            dbItem.IgnoreLight = False
            dbItem.EcoMode = False              'Eco Mode Disabled
            ' Eco mode starts off, but EcoMinutes is still preset from DEF_SIGN_ECO_MINUTES.
            dbItem.EcoMinutes = DEF_SIGN_ECO_MINUTES               'Display Shuts off after 5 minutes of Inactivity
            dbItem.TextColor = 1
            dbItem.TimedBrightness = False      'Timed Brightness Disabled
            dbItem.Language = 1                 'English

            '************************************************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description: Sets Default SIP Channel Settings
    '	
    '	Parameters:  SIP Channel Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 30March           Split C:\Data\VIP102BTool\Forms for defaults on VOIP Broadcast
    ' 10June            Remove Tones
    ' 13October         RTP Video Port Addition
    ' 02/04/16	        VIPManager - VOIP Broadcast
    ' 07/15/16          Add VIPChannels Setting used to Disable Channels
    ' 09/02/16          broadcast optimization
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSIPChannel, ByVal DevType As Integer, ByVal ChannelNum As Integer)

        ' SIP channel defaults. ChannelNum sets the channel and both RTP ports; DEVINFO may then
        ' replace the two timers.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Channel comes from ChannelNum, which also feeds GetRTPAudioPort and GetRTPVideoPort
            ' below, so the stored channel and ports stay consistent.
            dbItem.Channel = ChannelNum
            dbItem.PhoneNumber = ""
            dbItem.AutoDestination = ""
            dbItem.SecAutoDestination = ""
            dbItem.UserName = ""
            dbItem.Secret = ""
            dbItem.Realm = ""   'Causes a Realm Header Entry to be added (Authentication Domain Name)
            dbItem.CIDName = ""
            dbItem.CIDNumber = ""
            ' Proxy address starts as the unspecified IPv4 address, and proxy registration starts
            ' off.
            dbItem.ProxyAddress = "0.0.0.0"


            dbItem.RegisterProxy = False
            ' Proxy, local SIP and outbound ports each keep separate plain and TLS fields, with a
            ' DEF_ constant for every one.
            dbItem.ProxyPort = DEF_PROXY_PORT
            dbItem.ProxyPortTLS = DEF_PROXY_PORT_TLS
            dbItem.SIPPort = DEF_SIP_PORT
            dbItem.SIPPortTLS = DEF_SIP_PORT_TLS
            ' The audio port is computed from the channel by DeviceInfo, not stored as a constant,
            ' so each channel starts on its own port.
            dbItem.RTPPort = VoipDeviceInfo.DeviceInfo.GetRTPAudioPort(ChannelNum)

            dbItem.VOXSilence = False

            dbItem.OutboundProxy = ""
            dbItem.OutboundPort = DEF_OUTBOUND_PORT
            dbItem.OutboundPortTLS = DEF_OUTBOUND_PORT_TLS

            dbItem.Description = ""
            dbItem.IdleTimeout = 0  'Disabled
            dbItem.CallTimer = 0    'Disabled

            dbItem.DNSSrv = False

            dbItem.RelayTone = ""

            '************************************************************************************
            dbItem.RTPVideoPort = VoipDeviceInfo.DeviceInfo.GetRTPVideoPort(ChannelNum)
            ' The video payload and keep-alive timer come from DEF_ constants, while OptionsTimer
            ' starts at 0.
            dbItem.RTPVideoPayload = DEF_RTP_VIDEO_PAYLOAD
            dbItem.OptionsTimer = 0
            dbItem.KeepAliveTimer = DEF_SIP_KEEP_ALIVE_TIMER
            dbItem.BusyMessage = ""
            ' VIPChannels 0, with an empty busy message.
            dbItem.VIPChannels = 0

            ' Dial-code requirement, certificate validation, SRTP and media encryption all start
            ' off.
            dbItem.ReqDialCode = False
            dbItem.ValidateCert = False
            dbItem.SRTP = False
            dbItem.EncryptMedia = False

            ' Ring timeout and both SIP volumes start at 0.
            dbItem.RingTimeout = 0
            '************************************************************************************

            dbItem.SIPRecVol = 0
            dbItem.SIPXmtVol = 0

            '************************************************************************************

            If Not DEVINFO Is Nothing Then
                ' Same guard and override order as the channel overload: a valid DevType replaces
                ' CallTimer and IdleTimeout, and a missing table or unknown type keeps 0.
                If DEVINFO.IsValidDevice(DevType) = True Then

                    dbItem.CallTimer = DEVINFO(DevType).DefaultCallTimer
                    dbItem.IdleTimeout = DEVINFO(DevType).DefaultIdleTimeout

                End If
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default SIPControl Settings
    '	
    '	Parameters:  SIP Control Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 13April           Add Active and Deactive codes
    ' 07/03/18          Change Active and Deactive codes
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSIPControl, ByVal ChannelNum As Integer)

        ' SIP control defaults: the caller sets the channel, and the key strings are fixed.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.Channel = ChannelNum
            dbItem.PassCode = ""
            dbItem.StartKey = ""

            ' The relay and switch key strings use the same values as the dbVoipPhone overload, so
            ' both records start with matching keypad controls.
            dbItem.RelayKey = "4"
            dbItem.RelayActivate = "*"
            dbItem.RelayDeactivate = "#"

            dbItem.SwitchKey = "6"
            dbItem.SwitchActivate = "*"
            dbItem.SwitchDeactivate = "#"

            ' FirstKeyTimeout 30 and InterKeyTimeout 10, also the same as in the dbVoipPhone
            ' overload; no unit is stated here.
            dbItem.FirstKeyTimeout = 30
            dbItem.InterKeyTimeout = 10

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default SIP Extension Settings
    '	
    '	Parameters:  SIP Extension Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date       By       Reason
    ' 02/24/14            Added Extensions
    '
    ' 06/27/16          Stored Page Playback
    ' 02/21/17          Add DialCode Tests added to VIPSetup
    ' 03/15/07          Add Call Priority    
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSIPExtension, ByVal DevType As Integer, ByVal VersObj As Version)

        ' SIP extension defaults. DevType and VersObj decide, through DEVINFO, the timers and
        ' whether night ring starts on.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.Channel = 0
            dbItem.ExtensionNum = 0
            dbItem.ExtensionID = ""
            dbItem.StorePlay = False
            ' PlayCount starts at 1, while store-and-play and the announce/override options start
            ' off.
            dbItem.PlayCount = 1
            dbItem.AnnounceAll = False
            dbItem.OverrideAll = False
            ' Night ring starts off with an empty group and tone and offset 0; only the DEVINFO
            ' test below can turn it on.
            dbItem.NightRing = False
            dbItem.NightRingGroup = ""
            dbItem.NightRingTone = 0
            dbItem.NightRingOffset = 0

            dbItem.PreAnnounce = True
            dbItem.Description = ""
            dbItem.IdleTimeout = 0  'Disabled
            dbItem.CallTimer = 0    'Disabled

            dbItem.FwdBusy = ""

            dbItem.AskGroup = False

            ' MaxCalls and CallPriority come from DEF_SIP_ constants.
            dbItem.MaxCalls = DEF_SIP_MAX_CALLS
            dbItem.CallPriority = DEF_SIP_CALL_PRIORITY

            '************************************************************************************

            If Not DEVINFO Is Nothing Then
                If DEVINFO.IsValidDevice(DevType) = True Then

                    dbItem.CallTimer = DEVINFO(DevType).DefaultCallTimer
                    dbItem.IdleTimeout = DEVINFO(DevType).DefaultIdleTimeout
                    ' NightRing is only ever switched on here, never off. A device entry that
                    ' returns True for VersObj sets it to True, and anything else keeps the False
                    ' set above.
                    If DEVINFO(DevType).HasSIPNightRingDefaultOn(VersObj) = True Then
                        dbItem.NightRing = True
                    End If

                End If
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default SNMP Settings
    '	
    '	Parameters:  SNMP Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSNMP)

        ' SNMP defaults.
        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' SNMP starts enabled, unlike most services in this module, with the port from
            ' DEF_SNMP_PORT, a fixed community string, and empty location and contact.
            dbItem.SnmpEnabled = True
            dbItem.SnmpPort = DEF_SNMP_PORT
            dbItem.SnmpCommunity = "Nortavio"
            dbItem.SysLocation = ""
            dbItem.SysContact = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default SynApps Settings
    '	
    '	Parameters:  SynApps Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 04/23/17
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbSynAppsMain)

        Try

            '************************************************************************************

            dbItem.MacNum = ""
            ' Starts disabled without static servers; only the port is preset, from
            ' DEF_SYNAPPS_PORT.
            dbItem.SynAppsEnabled = False
            dbItem.StaticServers = False
            dbItem.SynAppsPort = DEF_SYNAPPS_PORT

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default Threat Level Properties
    '	
    '	Parameters:  Threat level Props Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 02/29/16	
    '  
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbThreatLevel)

        Try

            '************************************************************************************

            dbItem.MacNum = ""      'dbControls.xx
            ' Index 0 with an empty description; the caller sets the index for each level.
            dbItem.ItemIndex = 0     'ThreatLevel

            dbItem.Description = ""

            dbItem.MinPriority = 0          'Disabled
            dbItem.MaxPriority = 99         'Disabled

            ' Audio and text both start enabled, and blink starts off with no clear group.
            dbItem.UseAudio = True      'Enabled
            dbItem.UseText = True      'Enabled

            dbItem.ClearGroup = ""      'Blank

            dbItem.Blink = False    'Disabled

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default UPI Properties
    '	
    '	Parameters:  UPI Props Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '   VIP-200/Netcom
    ' 10/18/13  FXO/FXS Props added
    ' 12/24/14  Add StoreForward and ForwardRepeat Counters
    ' 12/22/14  PresChime and InterPage Delay against add for Netcom caues
    ' 08/18/17  DTMF Attributes after adding DTMF Signaling on Analog Ports
    ' 08/18/17  ReverseLeads for FXO/FXS lead Reversal
    ' 03/26/19  DialToneType Added
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbUPIProps)

        ' UPI defaults. The FXO/FXS fields set here are the ones that the HasDefaultFXOOut
        ' functions below test.
        Try

            '************************************************************************************

            dbItem.MacNum = ""      'dbControls.xx

            ' Both timeouts start at 0.
            dbItem.AbsoluteTimeout = 0
            dbItem.SilenceTimeout = 0

            dbItem.PageSecCode = ""
            ' PassCode starts with a fixed non-empty value while PageSecCode starts empty.
            dbItem.PassCode = "9972"

            dbItem.ReverseFXSLeads = False
            dbItem.PageVolume = DEF_UPI_PAGE_VOLUME

            dbItem.CustomPageSound = False

            ' Store-forward and forward-repeat counters start at 0, and the pre-page alert tone
            ' starts on.
            dbItem.StoreForward = 0
            dbItem.ForwardRepeat = 0

            dbItem.PrePageAlertTone = True
            dbItem.InterPageDelay = DEF_UPI_INTER_PAGE_DELAY

            '************************************************************************************

            dbItem.DTMFSignaling = False
            ' DTMF signaling starts off, but the digit count and the 2 for DelayAfterDTMF are
            ' preset.
            dbItem.DTMFDigits = DEF_UPI_DTMF_DIGITS
            dbItem.DelayAfterDTMF = 2

            ' PotsPriority 35 sits below the 40 that the hybrid overload uses for its emergency
            ' levels.
            dbItem.PotsPriority = 35
            dbItem.IFMode = 0
            dbItem.FXOOutCIDWait = False

            ' HasDefaultFXOOutOrig tests these origination fields. FXSRingTimeout and
            ' FXOOutHookDelay take DEF_UPI_ constants here, while that function compares them with
            ' the literals 30 and 1500.
            dbItem.FXORPDest = 0
            dbItem.FXSRPDest = 0

            dbItem.FXOAutoDest = ""

            dbItem.FXSRingTimeout = DEF_UPI_FXS_RING_TIMEOUT
            dbItem.FXOOutHookDelay = DEF_UPI_FXO_OUT_HOOK_DELAY

            dbItem.DialToneType = 0

            ' HasDefaultFXOOutVolumes tests these two volumes against 0, which is what they start
            ' at.
            dbItem.FXOOutRecVol = 0
            dbItem.FXOOutXmtVol = 0

            dbItem.AutoDTMF = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default VideoMain Settings
    '	
    '	Parameters:  VideoMain Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 09/2018           Video Model
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbVideoMain)

        Try

            '************************************************************************************

            dbItem.MacNum = ""
            dbItem.PhoneSystem = DEF_VIDEO_PHONE_SYSTEM    'Vonage
            dbItem.DvrStream = 0
            dbItem.DvrPort = 0
            dbItem.DvrDest = ""
            ' DvrRtpPload 96 is the lowest payload type in the dynamic RTP range; the stream, port
            ' and destination start unset.
            dbItem.DvrRtpPload = 96

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try


    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default VLAN Settings
    '	
    '	Parameters:  VLAN Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '   VIP-Rackmount
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbVLAN)

        Try

            '************************************************************************************

            dbItem.MacNum = ""      'dbControls.xx

            ' Static VLAN ID 0 with DHCP and LLDP both off; the application type starts at 1 and
            ' the LLDP timeout comes from DEF_VLAN_LLDP_TIMEOUT.
            dbItem.StaticID = 0

            dbItem.VlanDHCP = False
            dbItem.VlanLLDP = False
            dbItem.VlanAppType = 1      'Phone Gateway

            dbItem.LLDPTimeout = DEF_VLAN_LLDP_TIMEOUT

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default VoipPhone Settings
    '	
    '	Parameters:  VoipPhone Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '   VIP-Rackmount
    ' 02/24/14          Set Default Call Timer and Idle Timeout based on DeviceType
    ' 03/06/18          Fixed incorrect default
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbVoipPhone, ByVal DevType As Integer)

        ' VoIP phone defaults: fixed keypad settings plus the same DEVINFO timer override as the
        ' SIP overloads.
        Try

            '************************************************************************************

            dbItem.MacNum = ""      'dbControls.xx

            ' Both timers start disabled and are replaced below for a valid DevType.
            dbItem.IdleTimeout = 0  'Disabled
            dbItem.CallTimer = 0    'Disabled
            dbItem.BusyMessage = ""
            dbItem.FwdBusy = ""

            dbItem.XmtVol = 0
            dbItem.PassCode = ""

            dbItem.StartKey = ""

            ' The key strings and the timeouts below are the same values as in the dbSIPControl
            ' overload.
            dbItem.RelayKey = "4"
            dbItem.RelayActivate = "*"
            dbItem.RelayDeactivate = "#"


            dbItem.SwitchKey = "6"
            dbItem.SwitchActivate = "*"
            dbItem.SwitchDeactivate = "#"

            dbItem.FirstKeyTimeout = 30
            dbItem.InterKeyTimeout = 10

            '************************************************************************************

            If Not DEVINFO Is Nothing Then
                ' A missing table or unknown DevType keeps CallTimer and IdleTimeout at 0, and a
                ' valid one takes the device entry's values.
                If DEVINFO.IsValidDevice(DevType) = True Then

                    dbItem.CallTimer = DEVINFO(DevType).DefaultCallTimer
                    dbItem.IdleTimeout = DEVINFO(DevType).DefaultIdleTimeout

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default DB Volume Offsets
    '	
    '	Parameters:  Volume Offsets Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 06/11/16	
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbVolumeOffsets)

        Try
            '************************************************************************************

            dbItem.MacNum = ""

            ' All five volume offsets come from DEF_VOL_OFF_ constants, one for each level named
            ' in the trailing comments.
            dbItem.VolOffLow = DEF_VOL_OFF_LOW            'LOW
            dbItem.VolOffMed = DEF_VOL_OFF_MED            'MED
            dbItem.VolOffHigh = DEF_VOL_OFF_HIGH           'HIGH
            dbItem.VolOffEmerg = DEF_VOL_OFF_EMERG          'EMERG
            dbItem.VolOffAbs = DEF_VOL_OFF_ABS            'ABS

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default WebInterface Settings
    '	
    '	Parameters:  WebInterface Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '   VIP-84x
    ' 04/02/12          HTTPs Password Encryption
    ' 01/07/19          HttpsOnly setting for HTTPS Only Connections
    '   
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbWebInterface)

        Try

            '************************************************************************************
            dbItem.MacNum = ""      'dbControls.xx
            ' Web access starts enabled with a login duration of 600. HTTPS starts off, HttpsOnly
            ' is False and the certificate string is empty.
            dbItem.WebEnabled = True
            dbItem.WebLoginDur = 600
            dbItem.WebUserName = ""
            dbItem.WebPassword = "admin"
            ' WebPassHash starts empty while WebPassword is set on the line above.
            dbItem.WebPassHash = ""
            dbItem.HttpsFlag = False
            dbItem.HttpsOnly = False
            dbItem.HttpsCert = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '************************************************************************************
    '	modDefaultVIP/InitDefaults
    '	
    '	Description:
    '       Sets Default WIFI Settings
    '	
    '	Parameters:  WIFI Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12
    '   VIP-84x
    '************************************************************************************
    Sub InitDefaults(ByVal dbItem As VoipDataAccess.DataItems.dbWiFi, ByVal UseActive As Boolean)

        Try

            '************************************************************************************
            dbItem.MacNum = ""          'dbControls.xx
            ' IntfConfig starts at 0, the value HasDefaultSettings requires.
            dbItem.IntfConfig = 0       'Modified by Interface Loaded Devices
            ' UseActive chooses between the preset network and an empty one: True gives
            ' DEF_WIFI_ACTIVE_AUTH_TYPE and the active SSID, and False gives 0 and an empty SSID.
            dbItem.WiFiAuth = If(UseActive, DEF_WIFI_ACTIVE_AUTH_TYPE, 0)
            dbItem.WiFiSSID = If(UseActive, DEF_WIFI_ACTIVE_SSID, "")
            If UseActive Then
                ' Only the value returned by DataHelper.EncryptPasswdForDB is stored. The False
                ' branch stores an empty string, so HasDefaultSettings finds no password.
                dbItem.WiFiPasswd = DataHelper.EncryptPasswdForDB(DEF_WIFI_ACTIVE_PASSWD)
            Else
                dbItem.WiFiPasswd = ""
            End If

            ' The access point starts enabled with a blank SSID and password, which is exactly the
            ' state HasDefaultAP accepts as default.
            dbItem.APEnabled = True
            dbItem.APSSID = ""
            dbItem.APPasswd = ""

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '********************************************************************
    '	modDefaultVIP/HasDefaultFXOOutOrig
    '	
    '	Description:  Returns True if FXO outbound origination settings
    '   are set to Defaults
    '	
    '	Parameters:
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 10/30/13          Initial Creation
    '********************************************************************
    '   
    '********************************************************************
    Function HasDefaultFXOOutOrig(ByVal dbItem As VoipDataAccess.DataItems.dbUPIProps) As Boolean

        ' Starts True and is cleared by the first origination field that differs from its default;
        ' later fields are not examined once one fails.
        Dim Ret As Boolean

        Ret = True

        If dbItem.FXOOutCIDWait = True Then        'True=Expecting Caller ID before answer
            ' A False here means the record expects Caller ID before answering.
            Ret = False
        ElseIf dbItem.FXORPDest <> 0 Then    'Active Destination Option
            ' Any non-zero FXO destination option counts as a change from the default.
            Ret = False
        ElseIf dbItem.FXSRPDest <> 0 Then    'Active Destination Option
            ' Any non-zero FXS destination option counts as a change from the default.
            Ret = False
        ElseIf StrComp(dbItem.FXOAutoDest, "") <> 0 Then    'Primary Destination
            ' StrComp returns a non-zero value for any FXOAutoDest text that is not empty, so even
            ' a single space counts as a change.
            Ret = False
        ElseIf dbItem.FXSRingTimeout <> 30 Then
            ' This compares with the literal 30, not with DEF_UPI_FXS_RING_TIMEOUT. The check and
            ' the InitDefaults overload agree only while that constant is 30.
            Ret = False
        ElseIf dbItem.FXOOutHookDelay <> 1500 Then
            ' This compares with the literal 1500, not with DEF_UPI_FXO_OUT_HOOK_DELAY. The check
            ' and the InitDefaults overload agree only while that constant is 1500.
            Ret = False
        End If

        '-Exit Function-
        HasDefaultFXOOutOrig = Ret

    End Function

    '********************************************************************
    '	modDefaultVIP/HasDefaultFXOOutVolumes
    '	
    '	Description:  Returns True if FXO outbound volumes are set
    '   to Defaults
    '	
    '	Parameters:
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 10/30/13          Initial Creation
    '********************************************************************
    '   
    '********************************************************************
    Function HasDefaultFXOOutVolumes(ByVal dbItem As VoipDataAccess.DataItems.dbUPIProps) As Boolean

        Dim Ret As Boolean

        Ret = True

        ' Both outbound volumes must be exactly 0, the value the dbUPIProps overload assigns. Any
        ' other value, positive or negative, returns False.
        If dbItem.FXOOutRecVol <> 0 Then
            Ret = False
        ElseIf dbItem.FXOOutXmtVol <> 0 Then
            Ret = False
        End If

        '-Exit Function-
        HasDefaultFXOOutVolumes = Ret

    End Function

    '********************************************************************
    '	modDefaultVIP/HasDefaultAP
    '	
    '	Description:  Returns True if AP settings are set to Defaults
    '	
    '	Parameters:
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 02/24/14          Initial Creation
    '********************************************************************
    '   
    '********************************************************************
    Function HasDefaultAP(ByVal dbItem As VoipDataAccess.DataItems.dbWiFi) As Boolean

        Dim Ret As Boolean

        Ret = True

        If dbItem.APEnabled = False Then        'Disabled
            ' APEnabled must be True for the default state, matching InitDefaults, so turning the
            ' access point off counts as a change.
            Ret = False
        ElseIf String.IsNullOrWhiteSpace(dbItem.APSSID) = False Then    'Set SSID
            ' IsNullOrWhiteSpace treats Nothing, empty and whitespace-only SSIDs as blank. An SSID
            ' of "  " therefore still counts as default.
            Ret = False
        ElseIf String.IsNullOrWhiteSpace(dbItem.APPasswd) = False Then    'Set Passwd
            ' The same blank rule applies to the password, so a whitespace-only password is
            ' reported as default.
            Ret = False
        End If

        '-Exit Function-
        HasDefaultAP = Ret

    End Function

    '********************************************************************
    '	modDefaultVIP/HasDefaultSettings
    '	
    '	Description:  Returns True if Wifi settings are set to Defaults
    '	
    '	Parameters:
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 02/24/14          Initial Creation
    '********************************************************************
    '   
    '********************************************************************
    Function HasDefaultSettings(ByVal dbItem As VoipDataAccess.DataItems.dbWiFi) As Boolean

        Dim Ret As Boolean

        Ret = True
        ' The checks run in order and stop at the first difference, but the result is the same in
        ' any order: True only when every test passes.
        If dbItem.IntfConfig <> 0 Then
            Ret = False
        ElseIf dbItem.WiFiAuth <> 0 Then
            Ret = False
        ElseIf String.IsNullOrWhiteSpace(dbItem.WiFiSSID) = False Then    'HomeBlock
            ' A record initialised with UseActive True fails here, or earlier at WiFiAuth, because
            ' the active SSID constant is not blank.
            Ret = False
        ElseIf String.IsNullOrWhiteSpace(dbItem.WiFiPasswd) = False Then    'HomeBlock
            ' The stored password is the encrypted form, so any non-blank value returned by
            ' EncryptPasswdForDB makes this False.
            Ret = False
        ElseIf HasDefaultAP(dbItem) = False Then    'HomeBlock
            ' The access point state is delegated to HasDefaultAP, so both functions share a
            ' single definition of AP defaults.
            Ret = False
        End If

        '-Exit Function-
        HasDefaultSettings = Ret

    End Function

    '************************************************************************************
    '	modDefaultVIP/SetDefaultLevel
    '	
    '	Description:
    '       Sets Default Brightness
    '	
    '	Parameters:  Sign Brightness Object
    '	
    '	Returns:
    '	
    '	Modification history:
    '	
    ' Date      By      Reason
    ' 01/10/12  
    ' 11/05/15  Evening dimming to 10, then 7, 5, 3
    '************************************************************************************
    Sub SetDefaultLevel(ByVal dbItem As VoipDataAccess.DataItems.dbSignBrightness, ByVal MaxBrightness As Integer)

        ' Maps HourID to a brightness: dark early hours, 8 at hour 6, the maximum through the day,
        ' and a fixed dimming step through the evening.
        Try

            ' Hours 0 to 5 give 0. A negative HourID fails the first comparison and falls through
            ' to the Select below.
            If dbItem.HourID >= 0 And dbItem.HourID <= 5 Then

                dbItem.BrightLevel = 0

            Else

                Select Case dbItem.HourID

                    ' Hour 6 gets 8, a step between the dark early hours and the daytime level.
                    Case 6
                        dbItem.BrightLevel = 8

                    ' Hours 19 to 23 step down through 10, 7, 5 and 3. These are fixed values that
                    ' MaxBrightness does not limit: with MaxBrightness 6, hour 19 still gets 10.
                    Case 19
                        dbItem.BrightLevel = 10

                    Case 20
                        dbItem.BrightLevel = 7

                    Case 21
                        dbItem.BrightLevel = 5

                    Case 22
                        dbItem.BrightLevel = 3

                    Case 23
                        dbItem.BrightLevel = 3

                    ' Hours 7 to 18, and any HourID outside 0 to 23, land here and get the full
                    ' level.
                    Case Else
                        ' A positive MaxBrightness is used as it is, and 0 or a negative value
                        ' falls back to 12. For example, MaxBrightness 9 at hour 14 gives 9, and
                        ' MaxBrightness 0 gives 12.
                        dbItem.BrightLevel = If(MaxBrightness > 0, MaxBrightness, 12)

                End Select

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

End Module
