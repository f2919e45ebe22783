Imports VoipDeviceInfo

Partial Friend Class clsFileReader
	'reads VoIP settings files, creates FeatureSet
	Public Function ReadFeaturesFile(ByVal MacNum As String, ByVal FilePath As String, ByRef FeatSet As FeatureSet) As Boolean

		' Returns True when the file was read to the end, and also when it does not exist, in
		' which case FeatSet holds only the MAC. Returns False if anything throws; FeatSet then
		' keeps whatever entries were added before the failure.
		Dim Retv As Boolean
		Dim LineText As String
		Dim FileName As String
		Dim ComboTxt As String
		Dim GroupTxt As String
		Dim GroupType As DeviceEnums.FeatureGroups
		Dim IsMinMaxVal As Boolean
		Dim IsTextVal As Boolean
		Dim IsCombo As Boolean
		Dim FeatNum As String
		Dim FeatTxt As String
		Dim FeatObj As FeatureItem
		Dim LogicObj As FeatureItem
		Dim ComboObj As FeatureDef
		Dim IndPos As Integer
		Dim FeatValLower As String
		Dim LastParseStatus As String
		Dim TypeName As Type
		Dim FndCom As Boolean
		Dim AddLogic As Boolean
		Dim Reader As IO.StreamReader = Nothing

		Try
			Retv = True
			' FeatSet is ByRef and replaced here, so anything the caller passed in is discarded,
			' even when the file is missing or reading fails.
			FeatSet = New FeatureSet(MacNum)
			FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.Features)
			' The settings file name comes from DataFiles and is looked for only in the given
			' folder.
			FileName = IO.Path.Combine(FilePath, FileName)
			' A missing file is not treated as an error; the method still returns True with an
			' empty feature set.
			If IO.File.Exists(FileName) Then
				GroupTxt = String.Empty
				' Keys are matched only against the section whose header was last seen. Until a
				' recognised header appears, keys fall through every group case and end up in
				' ExtraDefs.
				GroupType = 0

				Reader = IO.File.OpenText(FileName)
				' Peek returns -1 at end of stream, so ReadLine inside the loop never returns
				' Nothing and the Trim below is safe.
				Do While Reader.Peek <> -1
					' Every per-line value is cleared here because they are all tested after the
					' key match. A flag or TypeName left over from the previous line would apply
					' the wrong parsing to a key that only sets FeatObj.
					FeatObj = Nothing
					TypeName = Nothing
					IsMinMaxVal = False
					IsTextVal = False
					IsCombo = False
					FndCom = False
					AddLogic = False
					FeatNum = String.Empty
					FeatTxt = String.Empty
					FeatValLower = String.Empty
					LineText = String.Empty
					LastParseStatus = String.Empty
					ComboTxt = String.Empty
					LineText = Reader.ReadLine
					' Trimming lets indented headers and keys match, and makes blank or
					' whitespace-only lines skip entirely.
					LineText = LineText.Trim
					If Not String.IsNullOrWhiteSpace(LineText) Then
						If LineText.StartsWith("[") Then
							'group name
							GroupTxt = LineText
							' An unknown section name leaves GroupType at 0, so every key under it
							' is kept in ExtraDefs tagged with that section name.
							GroupType = 0
							IndPos = InStr(LineText, "]")
							' Needs at least one character between the brackets. For "[SIP]" InStr
							' gives 5 and Mid(LineText, 2, 3) is "SIP", matched as "sip". For "[]"
							' or a header with no "]", GroupTxt stays as the whole trimmed line.
							If IndPos > 2 Then
								GroupTxt = Mid(LineText, 2, IndPos - 2)
								FeatValLower = GroupTxt.ToLower
								' Section names are matched case-insensitively.
								Select Case FeatValLower
									Case "global"
										GroupType = DeviceEnums.FeatureGroups.GlobalSys
									Case "informacast"
										GroupType = DeviceEnums.FeatureGroups.InfoCast
									Case "synapps"
										GroupType = DeviceEnums.FeatureGroups.SynApps
									Case "signdisplay"
										GroupType = DeviceEnums.FeatureGroups.SignDisplay
									Case "polycom"
										GroupType = DeviceEnums.FeatureGroups.Polycom
									Case "sip"
										GroupType = DeviceEnums.FeatureGroups.SipGroup
									Case "enhancedsip"
										GroupType = DeviceEnums.FeatureGroups.EnhancedSip
									Case "snmp"
										GroupType = DeviceEnums.FeatureGroups.SNMP
									Case "tli"
										GroupType = DeviceEnums.FeatureGroups.TliGroup
									Case "linesupervision"
										GroupType = DeviceEnums.FeatureGroups.LineSupervision
									Case "inputsupervision"
										GroupType = DeviceEnums.FeatureGroups.InputSupervision
									Case "groundsupervision"
										GroupType = DeviceEnums.FeatureGroups.GroundSupervision
									Case "signcountdown"
										GroupType = DeviceEnums.FeatureGroups.SignCountdown
									Case "mqtt"
										GroupType = DeviceEnums.FeatureGroups.MQTT
									Case "valgateway"
										GroupType = DeviceEnums.FeatureGroups.ValGateway
									Case "webintf"
										GroupType = DeviceEnums.FeatureGroups.WebInterface
									Case "codecs"
										GroupType = DeviceEnums.FeatureGroups.Codecs
									Case "security"
										GroupType = DeviceEnums.FeatureGroups.Security
									Case "vlan"
										GroupType = DeviceEnums.FeatureGroups.VLAN
									Case "devicesupervision"
										GroupType = DeviceEnums.FeatureGroups.DeviceSupervision
									Case "cacert"
										GroupType = DeviceEnums.FeatureGroups.CA_Certs
									Case "devicecert"
										GroupType = DeviceEnums.FeatureGroups.Device_Certs
									Case "inputs"
										GroupType = DeviceEnums.FeatureGroups.SignInputs
									Case "wifi"
										GroupType = DeviceEnums.FeatureGroups.WiFi
									Case "securecomms"
										GroupType = DeviceEnums.FeatureGroups.SecureComms
									Case "relayschedule"
										GroupType = DeviceEnums.FeatureGroups.RelaySchedule
									Case "callstatus"
										GroupType = DeviceEnums.FeatureGroups.CallStatus
									Case "volumeoffset"
										GroupType = DeviceEnums.FeatureGroups.VolumeOffset
									Case "vph"
										GroupType = DeviceEnums.FeatureGroups.VoxPageHandler
									Case "utm"
										GroupType = DeviceEnums.FeatureGroups.UniversalTM
								End Select
							End If
						Else
							'find equal sign to find feature number
							IndPos = InStr(LineText, "=")
							' With no "=" (InStr returns 0), or "=" as the first character, the
							' whole line becomes the key, no feature is matched, and the line is
							' kept in ExtraDefs with an empty value.
							If IndPos <= 1 Then
								FeatNum = LineText
							Else
								' Keys are trimmed and matched case-insensitively. For "Status =
								' 2", IndPos is 8, the key is "Status" and the value is "2".
								FeatNum = Trim(Mid(LineText, 1, IndPos - 1))
								FeatValLower = FeatNum.ToLower
								' found equal sign... value must follow
								If IndPos < LineText.Length Then
									FeatTxt = Trim(Mid(LineText, IndPos + 1))

									ComboTxt = FeatTxt
								End If

								' The same key name maps to a different feature type in each
								' section ("status", "nightring", "localrelaymonitor"), so the
								' group must be checked before the key. A key not listed under its
								' section leaves FeatObj as Nothing.
								Select Case GroupType
									Case DeviceEnums.FeatureGroups.GlobalSys
										Select Case FeatValLower
											Case "status"
												' Every section's "status" key is read as a status
												' code through GetFeatureStatus rather than as a
												' number or text.
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastStatus)
											Case "fullduplex"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastDuplex)
											Case "ntpdhcpoverride"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastNtpdhcpoverride)
											Case "ntpdynamicsettings"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastNtpdynamicsettings)
											Case "defaultdhcp"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastDefaultDHCP)
											Case "voxrelay"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastVoxRelay)
											Case "pphalfduplex"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastPPHalfDuplex)
											Case "superrelaydelay"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastSuperRelayDelay)
											Case "channelsupervision"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastChannelSupervision)
											Case "relaydtmfconfig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastRelayDtmfConfig)
											Case "pageonlychans"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInformacastPageOnlyChans)
											Case "inputsupervision"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastInputSupervision)
											Case "combinedinputconfig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastCombinedInputConfig)
											Case "dialcodepagegroup"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastDialCodePageGroup)
											Case "lockdowninput"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastLockDownInput)
											Case "speakertype"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SignSpeakerType)
											Case "overrideoriginatingpage"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastOverrideOriginatingPage)
											Case "outputfilter"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastOutputFilter)
											Case "syslogtcp"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastSyslogTcp)
											Case "llmnr"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastLLMNR)
											Case "livetimeadjust"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastLiveTimeAdjust)
											Case "dualvolumecontrol"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastDualVolumeControl)
											Case "multiplentpservers"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastMultipleNtpServers)
											Case "alternateinputconfig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastAlternateInputConfig)
											Case "emailssl"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InfoCastEmailSsl)
											Case "fwdnoanswer"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfoCastFwdNoAnswer)
											Case "volumecontrols"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInformacastVolumeControlGroup)
											Case "timeout_no_fwd"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastTimeoutNoFwd)
											Case "fxooutorig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastFxoOutorig)
											Case "igmpka"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastIGMPKeepAlive)
											Case "flashoncalls"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastFlashOnCalls)
											Case "pageonlytoggle"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SignPageOnlyToggle)
											Case "followdtmf"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastFollowDtmf)
											Case "ringtones"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.vol_group)
											Case "dtmftone"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignDtmfTone)
											Case "callanswerinput"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastCallAnswerInput)
											Case "stealth"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastStealth)
											Case "lockdownlist"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastLockdownList)
											Case "strobepriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SignStrobePriority)
											Case "serverinputs"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSerialServerLookupState)
											Case "globalpagevolume"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastGlobalPageVolume)
											Case "audiostatus"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastAudioStatus)
											Case "dialtonetype"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastDialtoneType)
											Case "fxooutvolume"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastFxoOutVol)
											Case "disablecallqueue"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastDisableCallQueue)
											Case "relaypriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastRelayPriority)
											Case "secondaryspeaker"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignSecondarySpeaker)
											Case "secondaryautodes"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignSecondaryAutodes)
											Case "autodtmfdes"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastAutodtmfdes)
											Case "extsuperlist"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SuperAddress)
											Case "codetranslation"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subCodeTranslation)
										End Select
									Case DeviceEnums.FeatureGroups.InfoCast
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysStatus)
											Case "resilency"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysResilency)
											Case "ntpclock"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysntpclock)
											Case "sipsupport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysSip)
											Case "ntponly"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.ClockNTPOnly)
											Case "snmptraps"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Monitoring)
											Case "rtptimeout"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.RTPTimeout)
											Case "signfontandcolor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysSignColor)
											Case "colorizepriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysColorizePriority)
											Case "dnssrvsupport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysDnsSrvSupport)
										End Select
									Case DeviceEnums.FeatureGroups.SynApps
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignInputs)
											Case "inputcontrol"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSerialServerInputControl)
										End Select
									Case DeviceEnums.FeatureGroups.SignDisplay
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignStatus)
											Case "clockformats"
												IsTextVal = True
												' Setting TypeName makes the text value be checked
												' against this enum below. Values it does not
												' support are also recorded in ExtraDefs.
												TypeName = GetType(DeviceEnums.ClockFormats)
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignClockFormats)
											Case "clockcolors"
												IsTextVal = True
												TypeName = GetType(DeviceEnums.SignColors)
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignClockColors)
											Case "lightsensor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignLightSensor)
											Case "fixedbrightness"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignFixedBrightness)
											Case "ecomode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignECOMode)
											Case "maxbrightness"
												' Min/max items are on only when their number is
												' above zero, e.g. "maxbrightness=0" gives off and
												' "maxbrightness=80" gives on.
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SignMaxBrightness)
											Case "timedbrightness"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignTimedBrightness)
											Case "clocklanguage"
												IsTextVal = True
												TypeName = GetType(DeviceEnums.SignLanguages)
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignClockLanguage)
										End Select
									Case DeviceEnums.FeatureGroups.Polycom
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SubInputSuperStatus)
										End Select
									Case DeviceEnums.FeatureGroups.SipGroup
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsStatus)
											Case "tcptransport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsTcpTransport)
											Case "tcptransportvisible"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsTcpTransportVisible)
											' Both spellings map to the same feature type, so
											' whichever appears first in the section is used.
											Case "registermon", "regmon"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsRegMon)
											Case "multicall"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsMultiCall)
											Case "callpriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsCallPriority)
											Case "channelmapping"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsChannelMapping)
											Case "trunkdialcode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SynAppsTrunkDialCode)
											Case "analogfailover"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SynAppsAnalogFailover)
											Case "nightring"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SipNightRing)
											Case "tlstransport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsTLSTransport)
											Case "srtp"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsSrtp)
											Case "ring_timeout"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SubAppRingTimeout)
											Case "sipvol"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastSipVol)
											Case "sipautodtmf"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsSipAutodtmf)
											Case "trunkmultidestination"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsMultiDest)
											Case "nightringtones"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsNightRingtones)
											Case "nightringoffset"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsNightRingOffset)
											Case "intercomforward"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsIntercomForward)
											Case "siptrunkmode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsSipTrunkMode)
										End Select
									Case DeviceEnums.FeatureGroups.EnhancedSip
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subEnhancedSipStatus)
											Case "nightring"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subEnhancedSipNightRing)
										End Select
									Case DeviceEnums.FeatureGroups.SNMP
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSnmpStatus)
										End Select
									Case DeviceEnums.FeatureGroups.TliGroup
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subTliStatus)
											Case "numtli"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subTliNumtli)
											Case "colors"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subTliColors)
										End Select
									Case DeviceEnums.FeatureGroups.LineSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGroundSupStatus)
											Case "localrelaymonitor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGrndSupLocalRelayMon)
											Case "selfsupervision"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.LocalSelfSupervision)
										End Select
									Case DeviceEnums.FeatureGroups.InputSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDevSupStatus)
											Case "localrelaymonitor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDevSupLocalRelayMon)
										End Select
									Case DeviceEnums.FeatureGroups.GroundSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignCountdownStatus)
											Case "localrelaymonitor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignCntdwnLocalRelayMonitor)
										End Select
									Case DeviceEnums.FeatureGroups.SignCountdown
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subMqttStatus)
											Case "countdownrelay"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSignCountdownRelay)
										End Select
									Case DeviceEnums.FeatureGroups.MQTT
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subValGatewayStatus)
										End Select
									Case DeviceEnums.FeatureGroups.ValGateway
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subPgAutodtmfStatus)
											Case "pgautodtmf"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subPgAutodtmfTones)
										End Select
									Case DeviceEnums.FeatureGroups.WebInterface
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subWebInterfaceStatus)
											Case "hashedpass"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subWebInterfaceHashedPass)
											Case "https"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subWebInterfaceHttps)
										End Select
									Case DeviceEnums.FeatureGroups.Codecs
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSynAppsCodecGroup)
											Case "g711"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfoCastG711)
											Case "g722"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfoCastG722)
											Case "g711_g722"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastG711_G722)
										End Select
									Case DeviceEnums.FeatureGroups.Security
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastSecurityGroupStatus)
											Case "securesource"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastSecuritySecureSource)
											Case "securedest"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastSecuritySecureDest)
											Case "acceptinsecurecalls"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastSecurityAcceptInsecure)
										End Select
									Case DeviceEnums.FeatureGroups.VLAN
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastVlanGroupStatus)
											Case "static_vlan_support"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastVlanStaticSetting)
											Case "lldp_vlan_support"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastVlanLLDP)
											Case "dhcp_vlan_support"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subInfocastVlanDHCP)
										End Select
									Case DeviceEnums.FeatureGroups.DeviceSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysSipStatus)
											Case "ipmode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysSipIpMode)
											Case "dialcodemode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subGlobalSysSipDialcodeMode)
										End Select
									Case DeviceEnums.FeatureGroups.CA_Certs
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSecuritySpaceStatus)
											Case "script"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSecuritySpaceScript)
											Case "slots"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSecuritySpaceSlots)
											Case "maxsize"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSecuritySpaceMaxSize)
											Case "extension"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSecuritySpaceExt)
										End Select
									Case DeviceEnums.FeatureGroups.Device_Certs
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDeviceSpaceStatus)
											Case "script"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDeviceSpaceScript)
											Case "slots"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDeviceSpaceSlots)
											Case "maxsize"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDeviceSpaceMaxSize)
											Case "extension"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subDeviceSpaceExt)
											Case "csr"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DeviceSpaceCsrState)
										End Select
									Case DeviceEnums.FeatureGroups.SignInputs
										Select Case FeatValLower
										Case "status"
											IsCombo = True
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSipDbStatus)
										Case "donotdisturb"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSipDbDoNotDisturb)
										Case "sitemanager"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSiginfoSiteManager)
										Case "swbootdelay"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SipDbTimedSwBoot)
										Case "swvaliditydelay"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSiginfoSwValiditydelay)
										Case "ignorebootinput"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSiginfoIgnoreBootInput)
										Case "volume_up_down"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SipDbVolUpDown)
											Case "sipfwdrequest"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.subSinInfoSipFwdRequest)
										End Select
									Case DeviceEnums.FeatureGroups.WiFi
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.WifiStatus)
											Case "apsupported"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.WifiApMode)
										End Select
									Case DeviceEnums.FeatureGroups.SecureComms
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SecureCommsStatus)
										End Select
									Case DeviceEnums.FeatureGroups.RelaySchedule
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.RelayScheduleStatus)
											Case "numevents"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.RelayScheduleNumEvents)
										End Select
									Case DeviceEnums.FeatureGroups.CallStatus
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CallStatusStatus)
											Case "display"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CallStatusDisplay)
											Case "endpoint"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CallStatusServer)
										End Select
									Case DeviceEnums.FeatureGroups.VolumeOffset
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VoxPageHandlerStatus)
											Case "ring"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VoxPageHandlerRing)

											Case "ringback"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VoxPageHandlerRingback)

											Case "privacy"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VoxPageHandlerPrivacy)

											Case "preannounce"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VoxPageHandlerPreannounce)
										End Select
									Case DeviceEnums.FeatureGroups.VoxPageHandler
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.UniversalTMStatus)
										End Select
									Case DeviceEnums.FeatureGroups.UniversalTM
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLanSupportStatus)
											Case "maxunicastroutes"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLanSupportMaxUnicastRoutes)
											Case "mcloopblocking"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLanSupportMcLoopBlocking)
										End Select
								End Select
							End If

							' An unmatched key is kept for review instead of being dropped.
							If FeatObj Is Nothing Then
								AddLogic = True
							Else
								If FeatObj.FeatType = 0 Then
									AddLogic = True
								Else
									' Only the first line for a feature type is used. A later line
									' mapping to the same type is skipped and is not recorded in
									' ExtraDefs either.
									If Not FeatSet.Contains(FeatObj.FeatType) Then
										If IsCombo Then
											' Status code 1 turns the feature on; any other code
											' leaves it off. Code 3 also records the line in
											' ExtraDefs with its raw value.
											FeatObj.FeatData = CInt(GetFeatureStatus(FeatTxt))
											FeatObj.FeatState = (FeatObj.FeatData = 1)
											AddLogic = (FeatObj.FeatData = 3)
										ElseIf IsTextVal Then
											' Text items are on whenever the value is not blank,
											' even when the enum check below fails.
											FeatObj.FeatString = FeatTxt
											FeatObj.FeatState = Not String.IsNullOrWhiteSpace(FeatTxt)
											If TypeName IsNot Nothing AndAlso Not EnumSupport.EnumSupportsAllValues(TypeName, FeatTxt, LastParseStatus) Then
												AddLogic = True
												' When the enum check gives a status message, that
												' message is stored as the extra definition's value
												' in place of the raw text.
												If Not String.IsNullOrWhiteSpace(LastParseStatus) Then
													ComboTxt = LastParseStatus
												End If
											End If

										Else
											' A value that is not a digit string leaves FeatData
											' as constructed. If IsDigitString accepts digits
											' beyond Integer range, CInt throws an
											' OverflowException, which ends the whole read and
											' returns False.
											If IsDigitString(FeatTxt) Then
												FeatObj.FeatData = CInt(FeatTxt)
											End If
											If IsMinMaxVal Then
												If FndCom Then
													FeatObj.FeatState = True
												Else
													FeatObj.FeatState = (FeatObj.FeatData > 0)
												End If
											Else
												' Plain on/off items take their state from the
												' numeric value via StringToBool, so an empty or
												' non-numeric value is judged from FeatData as
												' constructed.
												FeatObj.FeatState = StringToBool(CStr(FeatObj.FeatData))
											End If
										End If
										' The main item is added before any items derived from it,
										' so the volume sub-items follow their group in FeatSet.
										FeatSet.Add(FeatObj)

										If FeatObj.FeatType = DeviceEnums.FeatureTypes.subInformacastVolumeControlGroup Then
											Dim VolSet As List(Of FeatureItem) = Nothing
											' ComboTxt is cleared so that only text the volume
											' parser hands back is recorded in ExtraDefs, not the
											' raw volume string.
											ComboTxt = String.Empty
											ParseVolumeFeatString(FeatObj.FeatString, VolSet, ComboTxt)
											If VolSet IsNot Nothing Then
												' Sub-items are added as the parser returns them,
												' without the Contains check used for the main item.
												For Each LogicObj In VolSet
													FeatSet.Add(LogicObj)
												Next
											End If
											' Leftover text from the volume parser sends the
											' volumecontrols line to ExtraDefs with that text as
											' its value, even though the group item was added.
											If Not String.IsNullOrWhiteSpace(ComboTxt) Then
												AddLogic = True
											End If
										End If
										' When "serverinputs" is on, SerialServerInputs is added
										' as on as well, but only if that feature is not already
										' in the set.
										If FeatObj.FeatType = DeviceEnums.FeatureTypes.subSerialServerLookupState And FeatObj.FeatState AndAlso Not FeatSet.Contains(DeviceEnums.FeatureTypes.SerialServerInputs) Then
											LogicObj = New FeatureItem(DeviceEnums.FeatureTypes.SerialServerInputs)
											LogicObj.FeatState = True
											LogicObj.FeatData = CInt(BoolToString(LogicObj.FeatState))
											FeatSet.Add(LogicObj)
										End If
									End If
								End If
							End If

							' A line reaches ExtraDefs only if it has a key. The section text and
							' key are stored as read, so the original casing is kept.
							If AddLogic AndAlso Not String.IsNullOrWhiteSpace(FeatNum) Then
								ComboObj = New FeatureDef
								ComboObj.GroupTag = GroupTxt
								ComboObj.FeatTag = FeatNum
								ComboObj.FeatValue = ComboTxt
								' ExtraDefs is created only on the first extra definition. When
								' every line was recognised it stays Nothing, so readers must
								' check it before use.
								If FeatSet.ExtraDefs Is Nothing Then
									FeatSet.ExtraDefs = New List(Of FeatureDef)
								End If
								FeatSet.ExtraDefs.Add(ComboObj)
							End If
						End If
					End If
				Loop
			End If

			Return Retv
		Catch ex As Exception
			' Any failure, including an unreadable file or a value CInt cannot convert, is written
			' to the trace output and reported only through the False result.
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			' Runs on every path, including the early Returns, so the file handle is released
			' whether reading succeeded or failed.
			If Reader IsNot Nothing Then
				Reader.Close()
				Reader = Nothing
			End If
		End Try


	End Function

End Class
