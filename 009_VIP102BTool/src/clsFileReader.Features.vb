' Parses the device's features settings file into a FeatureSet for one MAC number; the file is
' INI-style text of bracketed group headers and key=value lines. Each header sets the current
' group, and each key line is matched against that group's known keys to build a FeatureItem.
' Flags set alongside the match decide whether the value is read as a status code, as free text or
' as a number. A matched item is added only if the set lacks its feature type. Lines that match no
' known key, status code 3, text that fails enum validation and leftover volume-control text are
' kept verbatim as FeatureDef entries in ExtraDefs.
Imports VoipDeviceInfo

Partial Friend Class clsFileReader
	'reads VoIP settings files, creates FeatureSet
	Public Function ReadFeaturesFile(ByVal MacNum As String, ByVal FilePath As String, ByRef FeatSet As FeatureSet) As Boolean

		' Retv is set True once, so the function returns True when the file is missing or fully
		' read, and False only when an exception reaches the Catch.
		Dim Retv As Boolean
		Dim LineText As String
		Dim FileName As String
		' ComboTxt is the value text saved into an extra FeatureDef. It starts as the raw text
		' after '=' and may be replaced by an enum parse message or by text that
		' ParseVolumeFeatString leaves over.
		Dim ComboTxt As String
		' GroupTxt holds the last header's inner text, or the whole header line when no name sits
		' between the brackets, and is copied into each extra definition.
		Dim GroupTxt As String
		' Group of the most recent header. The value 0 matches no Case below, so keys before any
		' header or under an unknown header all become extra definitions.
		Dim GroupType As DeviceEnums.FeatureGroups
		' IsMinMaxVal, IsTextVal and IsCombo pick how FeatTxt is read once a key matches. IsCombo
		' is tested first, then IsTextVal; with neither set, the value is read as a number.
		Dim IsMinMaxVal As Boolean
		Dim IsTextVal As Boolean
		Dim IsCombo As Boolean
		Dim FeatNum As String
		Dim FeatTxt As String
		Dim FeatObj As FeatureItem
		Dim LogicObj As FeatureItem
		Dim ComboObj As FeatureDef
		Dim IndPos As Integer
		' Reused for both the lowercased group name and the lowercased key, so matching is
		' case-insensitive while GroupTxt and FeatNum keep their original casing.
		Dim FeatValLower As String
		' Receives the message from EnumSupportsAllValues when an enum-backed text value is not
		' fully supported.
		Dim LastParseStatus As String
		' When set, TypeName names the enum that a text feature's value must fit; only the three
		' sign clock keys set it.
		Dim TypeName As Type
		Dim FndCom As Boolean
		' AddLogic marks the current line to be kept verbatim as a FeatureDef in
		' FeatSet.ExtraDefs.
		Dim AddLogic As Boolean
		' Starts as Nothing so the Finally block can tell whether the file was ever opened.
		Dim Reader As IO.StreamReader = Nothing

		Try
			Retv = True
			' The ByRef set is replaced before the file check. The caller therefore gets a fresh
			' set for MacNum: empty if the file is missing, and partly filled if an exception
			' stops the read.
			FeatSet = New FeatureSet(MacNum)
			' The file name for the Features file kind comes from DataFiles and is joined to the
			' given folder.
			FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.Features)
			FileName = IO.Path.Combine(FilePath, FileName)
			' A missing file is not an error: the function still returns True with an empty set.
			If IO.File.Exists(FileName) Then
				GroupTxt = String.Empty
				GroupType = 0

				Reader = IO.File.OpenText(FileName)
				' Peek returns -1 only at end of stream, so the loop also handles a final line
				' that has no trailing newline.
				Do While Reader.Peek <> -1
					' Every per-line variable is reset here, so flags, enum type and text from the
					' previous key cannot leak into the next line or into an extra definition.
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
					' Trimming lets indented headers and keys be recognised, and makes
					' whitespace-only lines fail the next test so they are skipped.
					LineText = LineText.Trim
					If Not String.IsNullOrWhiteSpace(LineText) Then
						If LineText.StartsWith("[") Then
							'group name
							GroupTxt = LineText
							' GroupType returns to 0 at every header, so a header with an unknown
							' name stops the previous group's keys from matching under it.
							GroupType = 0
							' InStr is 1-based and returns 0 when the character is absent. For
							' '[SIP]' IndPos is 5 and Mid(LineText, 2, 3) gives 'SIP'. For '[]'
							' IndPos is 2 and for '[SIP' it is 0; in both cases GroupTxt keeps the
							' raw line and the group stays 0.
							IndPos = InStr(LineText, "]")
							If IndPos > 2 Then
								GroupTxt = Mid(LineText, 2, IndPos - 2)
								FeatValLower = GroupTxt.ToLower
								' Header names not listed here leave GroupType at 0.
								Select Case FeatValLower
									Case "global"
										GroupType = DeviceEnums.FeatureGroups.GlobalVals
									Case "informacast"
										GroupType = DeviceEnums.FeatureGroups.InformaCast
									Case "synapps"
										GroupType = DeviceEnums.FeatureGroups.SynApps
									Case "signdisplay"
										GroupType = DeviceEnums.FeatureGroups.SignDisplay
									Case "polycom"
										GroupType = DeviceEnums.FeatureGroups.Polycom
									Case "sip"
										GroupType = DeviceEnums.FeatureGroups.SIPStandard
									Case "enhancedsip"
										GroupType = DeviceEnums.FeatureGroups.SIPEnhanced
									Case "snmp"
										GroupType = DeviceEnums.FeatureGroups.SNMP
									Case "tli"
										GroupType = DeviceEnums.FeatureGroups.ThreatLevels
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
										GroupType = DeviceEnums.FeatureGroups.CACert
									Case "devicecert"
										GroupType = DeviceEnums.FeatureGroups.DevCert
									Case "inputs"
										GroupType = DeviceEnums.FeatureGroups.Inputs
									Case "wifi"
										GroupType = DeviceEnums.FeatureGroups.WiFi
									Case "securecomms"
										GroupType = DeviceEnums.FeatureGroups.EncryptComms
									Case "relayschedule"
										GroupType = DeviceEnums.FeatureGroups.RelaySchedule
									Case "callstatus"
										GroupType = DeviceEnums.FeatureGroups.CallStatus
									Case "volumeoffset"
										GroupType = DeviceEnums.FeatureGroups.VolumeOffset
									Case "vph"
										GroupType = DeviceEnums.FeatureGroups.VPH
									Case "utm"
										GroupType = DeviceEnums.FeatureGroups.UTM
								End Select
							End If
						Else
							'find equal sign to find feature number
							IndPos = InStr(LineText, "=")
							' IndPos is 0 when there is no '=' and 1 when the trimmed line starts
							' with it. In both cases the whole line becomes FeatNum, no item is
							' built, and the line is kept as an extra definition with an empty
							' value.
							If IndPos <= 1 Then
								FeatNum = LineText
							Else
								' The key is the trimmed text left of the first '='. For 'status =
								' 1', IndPos is 8 and FeatNum is 'status'. Only the first '='
								' splits, so a value may itself contain '='.
								FeatNum = Trim(Mid(LineText, 1, IndPos - 1))
								FeatValLower = FeatNum.ToLower
								' found equal sign... value must follow
								If IndPos < LineText.Length Then
									' For 'status = 1', Mid from position 9 gives ' 1', trimmed to
									' '1'.
									FeatTxt = Trim(Mid(LineText, IndPos + 1))

									' ComboTxt keeps the raw value for ExtraDefs unless validation
									' or volume parsing replaces it below.
									ComboTxt = FeatTxt
								End If

								' Keys are matched only within the current group, so the same key
								' maps to a different feature type per group. For example,
								' 'status' or 'localrelaymonitor' yields a different type under
								' each header. Every 'status' key is read as a status code.
								Select Case GroupType
									Case DeviceEnums.FeatureGroups.GlobalVals
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_Main)
											Case "fullduplex"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_FullDuplex)
											Case "ntpdhcpoverride"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_NtpOverride)
											Case "ntpdynamicsettings"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_NtpDynamic)
											Case "defaultdhcp"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_DefaultDHCP)
											Case "voxrelay"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_VoxRelay)
											Case "pphalfduplex"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_HalfDuplex)
											Case "superrelaydelay"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_SuperRelayDelay)
											Case "channelsupervision"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_ChannelSupervise)
											Case "relaydtmfconfig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_RelayDTMFConfig)
											Case "pageonlychans"
												' Text features keep the value as a string rather
												' than parsing a number.
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_PageOnlyChans)
											Case "inputsupervision"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_InputSupervise)
											Case "combinedinputconfig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_ComboInputConfig)
											Case "dialcodepagegroup"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_DialCodeGroup)
											Case "lockdowninput"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_LockdownInput)
											Case "speakertype"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_SpeakerType)
											Case "overrideoriginatingpage"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_OverrideOrigPage)
											Case "outputfilter"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_OutputFilter)
											Case "syslogtcp"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_SyslogTcp)
											Case "llmnr"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_LLMNR)
											Case "livetimeadjust"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_LiveTimeAdjust)
											Case "dualvolumecontrol"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_DualVolumeControl)
											Case "multiplentpservers"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_NtpMultiServers)
											Case "alternateinputconfig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_AltInputConfig)
											Case "emailssl"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_EmailSSL)
											Case "fwdnoanswer"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_FwdNoAnswer)
											Case "volumecontrols"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_VolumeControls)
											Case "timeout_no_fwd"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_NoFwdTimeout)
											Case "fxooutorig"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_FXOOutOrig)
											Case "igmpka"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_IGMPKeepAlive)
											Case "flashoncalls"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_FlashOnCalls)
											Case "pageonlytoggle"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_LineOutToggle)
											Case "followdtmf"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_FollowDTMF)
											Case "ringtones"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_RingTones)
											Case "dtmftone"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_DTMFTone)
											Case "callanswerinput"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_CallAnswerInput)
											Case "stealth"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_StealthMode)
											Case "lockdownlist"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_LockdownList)
											Case "strobepriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_StrobePriority)
											Case "serverinputs"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_ServerInputs)
											Case "globalpagevolume"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_GlobalPageVol)
											Case "audiostatus"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_AudioStatus)
											Case "dialtonetype"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_DialToneType)
											Case "fxooutvolume"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_FXOOutVolume)
											Case "disablecallqueue"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_DisableCallQueue)
											Case "relaypriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_RelayPriority)
											Case "secondaryspeaker"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_SecondarySpeaker)
											Case "secondaryautodes"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_ChnlSecAutoDest)
											Case "autodtmfdes"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_AutoDTMFDes)
											Case "extsuperlist"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_ExtSuperList)
											Case "codetranslation"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_CodeTranslation)
										End Select
									Case DeviceEnums.FeatureGroups.InformaCast
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_Main)
											Case "resilency"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_Manual)
											Case "ntpclock"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_TimeCtrl)
											Case "sipsupport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_SIPSupport)
											Case "ntponly"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_NtpOnly)
											Case "snmptraps"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_SnmpTraps)
											Case "rtptimeout"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_RtpTimeout)
											Case "signfontandcolor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_SignFontColor)
											Case "colorizepriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_ColorPriority)
											Case "dnssrvsupport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.IC_DNSSrv)
										End Select
									Case DeviceEnums.FeatureGroups.SynApps
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SynApps_Main)
											Case "inputcontrol"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SynApps_Input)
										End Select
									Case DeviceEnums.FeatureGroups.SignDisplay
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_Main)
											Case "clockformats"
												IsTextVal = True
												' Setting TypeName makes the text value be checked
												' against this enum after matching. A value the enum
												' does not fully support is also recorded in
												' ExtraDefs.
												TypeName = GetType(DeviceEnums.ClockFormats)
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_ClockFormat)
											Case "clockcolors"
												IsTextVal = True
												TypeName = GetType(DeviceEnums.SignColors)
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_ClockColor)
											Case "lightsensor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_LightSensor)
											Case "fixedbrightness"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_FixedBrightness)
											Case "ecomode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_EcoMode)
											Case "maxbrightness"
												' Min/max features take a count whose state is on
												' only when the count is above zero.
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_MaxBrightness)
											Case "timedbrightness"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_TimedBrightness)
											Case "clocklanguage"
												IsTextVal = True
												TypeName = GetType(DeviceEnums.SignLanguages)
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Sign_Language)
										End Select
									Case DeviceEnums.FeatureGroups.Polycom
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Polycom_Main)
										End Select
									Case DeviceEnums.FeatureGroups.SIPStandard
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_Main)
											Case "tcptransport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_TcpTransport)
											Case "tcptransportvisible"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_TransVisible)
											' Both spellings map to the same type; whichever
											' appears first wins, because a later duplicate is
											' skipped.
											Case "registermon", "regmon"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_RegStatus)
											Case "multicall"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_MultiCall)
											Case "callpriority"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_CallPriority)
											Case "channelmapping"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_ChannelMapping)
											Case "trunkdialcode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_TrunkDialCode)
											Case "analogfailover"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_AnalogFailover)
											Case "nightring"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_NightRingStandard)
											Case "tlstransport"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_TLSTransport)
											Case "srtp"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_SRTP)
											Case "ring_timeout"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_RingTimeout)
											Case "sipvol"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_Volumes)
											Case "sipautodtmf"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_AutoDTMF)
											Case "trunkmultidestination"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_TrunkMultiDest)
											Case "nightringtones"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_NightRingTone)
											Case "nightringoffset"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_NightRingOffset)
											Case "intercomforward"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_IntercomFwd)
											Case "siptrunkmode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_TrunkMode)
										End Select
									Case DeviceEnums.FeatureGroups.SIPEnhanced
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_Enhanced)
											' This is the same key as in the standard SIP group
											' but a different feature type, chosen by the current
											' header.
											Case "nightring"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SIP_NightRingEnhanced)
										End Select
									Case DeviceEnums.FeatureGroups.SNMP
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SNMP_Main)
										End Select
									Case DeviceEnums.FeatureGroups.ThreatLevels
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.TLI_Main)
											Case "numtli"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.TLI_Count)
											Case "colors"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.TLI_Colors)
										End Select
									Case DeviceEnums.FeatureGroups.LineSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.LineSuper_Main)
											Case "localrelaymonitor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.LineSuper_Relay)
											Case "selfsupervision"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.LineSuper_Self)
										End Select
									Case DeviceEnums.FeatureGroups.InputSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InputSuper_Main)
											Case "localrelaymonitor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.InputSuper_Relay)
										End Select
									Case DeviceEnums.FeatureGroups.GroundSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GroundSuper_Main)
											Case "localrelaymonitor"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.GroundSuper_Relay)
										End Select
									Case DeviceEnums.FeatureGroups.SignCountdown
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SignCD_Main)
											Case "countdownrelay"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.SignCD_Relay)
										End Select
									Case DeviceEnums.FeatureGroups.MQTT
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.MQTT_Main)
										End Select
									Case DeviceEnums.FeatureGroups.ValGateway
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.ValGateway_Main)
											Case "pgautodtmf"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.ValGateway_AutoDTMF)
										End Select
									Case DeviceEnums.FeatureGroups.WebInterface
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Web_Main)
											Case "hashedpass"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Web_HashedPass)
											Case "https"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Web_Https)
										End Select
									Case DeviceEnums.FeatureGroups.Codecs
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Codecs_Main)
											Case "g711"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Codecs_G711)
											Case "g722"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Codecs_G722)
											Case "g711_g722"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Codecs_G711_G722)
										End Select
									Case DeviceEnums.FeatureGroups.Security
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Secure_Main)
											Case "securesource"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Secure_Source)
											Case "securedest"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Secure_Dest)
											Case "acceptinsecurecalls"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Secure_AcceptInsecure)
										End Select
									Case DeviceEnums.FeatureGroups.VLAN
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLAN_Main)
											Case "static_vlan_support"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLAN_Static)
											Case "lldp_vlan_support"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLAN_LLDP)
											Case "dhcp_vlan_support"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VLAN_DHCP)
										End Select
									Case DeviceEnums.FeatureGroups.DeviceSupervision
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevSuper_Main)
											Case "ipmode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevSuper_IPMode)
											Case "dialcodemode"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevSuper_CodeMode)
										End Select
									Case DeviceEnums.FeatureGroups.CACert
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CACert_Main)
											Case "script"
												' The certificate script and extension are free
												' text, while slots and size are counts.
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CACert_Script)
											Case "slots"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CACert_Slots)
											Case "maxsize"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CACert_MaxSize)
											Case "extension"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CACert_Extension)
										End Select
									Case DeviceEnums.FeatureGroups.DevCert
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevCert_Main)
											Case "script"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevCert_Script)
											Case "slots"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevCert_Slots)
											Case "maxsize"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevCert_MaxSize)
											Case "extension"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevCert_Extension)
											Case "csr"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.DevCert_CSR)
										End Select
									Case DeviceEnums.FeatureGroups.Inputs
										Select Case FeatValLower
										Case "status"
											IsCombo = True
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_Main)
										Case "donotdisturb"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_DND)
										Case "sitemanager"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_SiteManager)
										Case "swbootdelay"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_BootDelay)
										Case "swvaliditydelay"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_ValidityDelay)
										Case "ignorebootinput"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_IgnoreBoot)
										Case "volume_up_down"
											FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_VolumeUpDown)
											Case "sipfwdrequest"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.Inputs_SIPFwdRequest)
										End Select
									Case DeviceEnums.FeatureGroups.WiFi
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.WiFi_Main)
											Case "apsupported"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.WiFi_AP)
										End Select
									Case DeviceEnums.FeatureGroups.EncryptComms
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.EncryptComms_Main)
										End Select
									Case DeviceEnums.FeatureGroups.RelaySchedule
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.RelaySched_Main)
											Case "numevents"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.RelaySched_Events)
										End Select
									Case DeviceEnums.FeatureGroups.CallStatus
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CallStatus_Main)
											Case "display"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CallStatus_Display)
											Case "endpoint"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.CallStatus_EndPoint)
										End Select
									Case DeviceEnums.FeatureGroups.VolumeOffset
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VolOffset_Main)
											Case "ring"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VolOffset_RingTone)

											Case "ringback"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VolOffset_Ringback)

											Case "privacy"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VolOffset_Privacy)

											Case "preannounce"
												IsTextVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VolOffset_PreAnn)
										End Select
									Case DeviceEnums.FeatureGroups.VPH
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.VPH_Main)
										End Select
									Case DeviceEnums.FeatureGroups.UTM
										Select Case FeatValLower
											Case "status"
												IsCombo = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.UTM_Main)
											Case "maxunicastroutes"
												IsMinMaxVal = True
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.UTM_MaxRoutes)
											Case "mcloopblocking"
												FeatObj = New FeatureItem(DeviceEnums.FeatureTypes.UTM_LoopBlocking)
										End Select
								End Select
							End If

							' No match leaves FeatObj Nothing, so the line is kept as an extra
							' definition instead of being dropped.
							If FeatObj Is Nothing Then
								AddLogic = True
							Else
								' A FeatType of 0 is treated the same as no match.
								If FeatObj.FeatType = 0 Then
									AddLogic = True
								Else
									' Only the first line for a feature type is used. A repeated
									' key, or an alias such as 'regmon' after 'registermon', is
									' neither added nor recorded in ExtraDefs, because AddLogic
									' stays False.
									If Not FeatSet.Contains(FeatObj.FeatType) Then
										If IsCombo Then
											' GetFeatureStatus turns the value text into a status
											' code, and the item is added for every code.
											' FeatState is on only for code 1, and code 3 also
											' keeps the raw line in ExtraDefs.
											FeatObj.FeatData = CInt(GetFeatureStatus(FeatTxt))
											FeatObj.FeatState = (FeatObj.FeatData = 1)
											AddLogic = (FeatObj.FeatData = 3)
										ElseIf IsTextVal Then
											' Text features keep the value verbatim and count as
											' on whenever any non-blank text is present, even if
											' the enum check below fails.
											FeatObj.FeatString = FeatTxt
											FeatObj.FeatState = Not String.IsNullOrWhiteSpace(FeatTxt)
											' Validation runs only for the enum-backed sign keys.
											' On failure the line is also recorded, and the parse
											' message, when there is one, replaces the raw value
											' as the recorded text.
											If TypeName IsNot Nothing AndAlso Not EnumSupport.EnumSupportsAllValues(TypeName, FeatTxt, LastParseStatus) Then
												AddLogic = True
												If Not String.IsNullOrWhiteSpace(LastParseStatus) Then
													ComboTxt = LastParseStatus
												End If
											End If

										Else
											' Non-digit text leaves FeatData as the FeatureItem
											' constructor set it. A digit string too large for
											' Integer makes CInt throw, which ends the whole read
											' through the Catch with a partly filled set.
											If IsDigitString(FeatTxt) Then
												FeatObj.FeatData = CInt(FeatTxt)
											End If
											' For min/max features, 'numtli=4' gives FeatData 4
											' and FeatState True, while 'numtli=0' gives False.
											If IsMinMaxVal Then
												If FndCom Then
													FeatObj.FeatState = True
												Else
													FeatObj.FeatState = (FeatObj.FeatData > 0)
												End If
											Else
												' Other numeric features pass their number through
												' CStr into StringToBool to get the on/off state.
												FeatObj.FeatState = StringToBool(CStr(FeatObj.FeatData))
											End If
										End If
										' The base item enters the set before any items derived
										' from it are added below.
										FeatSet.Add(FeatObj)

										' Volume controls expand into further items that
										' ParseVolumeFeatString builds from the stored text. These
										' items are added without a Contains check.
										If FeatObj.FeatType = DeviceEnums.FeatureTypes.GB_VolumeControls Then
											Dim VolSet As List(Of FeatureItem) = Nothing
											' ComboTxt is cleared so that only text returned by
											' the parser, not the raw value, decides whether and
											' what is recorded in ExtraDefs.
											ComboTxt = String.Empty
											ParseVolumeFeatString(FeatObj.FeatString, VolSet, ComboTxt)
											' If the parser leaves VolSet as Nothing, no derived
											' items are added.
											If VolSet IsNot Nothing Then
												For Each LogicObj In VolSet
													FeatSet.Add(LogicObj)
												Next
											End If
											If Not String.IsNullOrWhiteSpace(ComboTxt) Then
												AddLogic = True
											End If
										End If
										' When "serverinputs" is on, GB_CodeList is added
										' as on as well, but only if that feature is not already
										' in the set.
										If FeatObj.FeatType = DeviceEnums.FeatureTypes.GB_ServerInputs And FeatObj.FeatState AndAlso Not FeatSet.Contains(DeviceEnums.FeatureTypes.GB_CodeList) Then
											LogicObj = New FeatureItem(DeviceEnums.FeatureTypes.GB_CodeList)
											LogicObj.FeatState = True
											' FeatData is derived from the state through
											' BoolToString and CInt, so it holds whatever number
											' BoolToString gives for True.
											LogicObj.FeatData = CInt(BoolToString(LogicObj.FeatState))
											FeatSet.Add(LogicObj)
										End If
									End If
								End If
							End If

							' A recorded line keeps the group text, key and value as found, so
							' unrecognised or partly supported settings are still carried in the
							' set.
							If AddLogic AndAlso Not String.IsNullOrWhiteSpace(FeatNum) Then
								ComboObj = New FeatureDef
								ComboObj.GroupTag = GroupTxt
								ComboObj.FeatTag = FeatNum
								ComboObj.FeatValue = ComboTxt
								' ExtraDefs is created on first need, so it remains Nothing when
								' no line had to be recorded.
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
			' Any exception, whether from file I/O, CInt or the helper calls, is written to the
			' trace output and reported as False. FeatSet keeps the items added before the
			' failure.
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			' The reader is closed on both the normal and the exception path; it is Nothing only
			' if the file was never opened.
			If Reader IsNot Nothing Then
				Reader.Close()
				Reader = Nothing
			End If
		End Try


	End Function

End Class
