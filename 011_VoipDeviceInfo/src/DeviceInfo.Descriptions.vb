Partial Public Class DeviceInfo
#Region "Device type methods"

	''' <summary>One-way mode of a device type; Unknown for a type this object holds no features for.</summary>
	Public Function OneWayMode(ByVal DevType As Integer) As DeviceEnums.OneWayModes
		If Not IsValidDevice(DevType) Then Return DeviceEnums.OneWayModes.Unknown
		Return Item(DevType).OneWayMode
	End Function

	''' <summary>
	''' Type description for lists: a type whose one-way mode is selectable (Dual) gets the one-way
	''' or talkback suffix of the box's flag, e.g. "Speaker (OW)"; other types keep the description.
	''' </summary>
	Public Function BuildDevTypeDesc(ByVal Desc As String, ByVal DevType As Integer, ByVal OneWayFlag As Boolean) As String
		Dim RetStr As String = If(Desc, "").Trim
		Try
			If IsValidDevice(DevType) AndAlso (Item(DevType).OneWayMode = DeviceEnums.OneWayModes.Dual) Then
				RetStr &= " " & If(OneWayFlag, ONE_WAY_SUFFIX, TALKBACK_SUFFIX)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetStr
	End Function

	''' <summary>A channel description trimmed and cut to the channel description length of the type.</summary>
	Public Function FixChannelDesc(ByVal Desc As String, ByVal DevType As Integer) As String
		Dim RetStr As String = If(Desc, "").Trim
		Try
			If IsValidDevice(DevType) Then
				Dim MaxLen As Integer = Item(DevType).ChannelDescLen
				If (MaxLen > 0) AndAlso (RetStr.Length > MaxLen) Then RetStr = RetStr.Substring(0, MaxLen).TrimEnd
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetStr
	End Function

	''' <summary>
	''' Software rev shown for a device: major.minor.build of VersObj. A type whose startup rev is
	''' its software build (RevIsSoftware) takes a missing build from the third part of StartupRev.
	''' Nothing gives an empty string.
	''' </summary>
	Public Function FixSoftwareRev(ByVal VersObj As Version, ByVal StartupRev As String, ByVal DevType As Integer) As String
		If VersObj Is Nothing Then Return ""
		Dim Build As Integer = Math.Max(VersObj.Build, 0)
		Try
			If (Build = 0) AndAlso IsValidDevice(DevType) AndAlso
			   (Item(DevType).StartupRevType = DeviceEnums.StartupRevTypes.RevIsSoftware) AndAlso
			   (Not String.IsNullOrWhiteSpace(StartupRev)) Then
				Dim Parts As String() = StartupRev.Trim.Split("."c)
				If Parts.Length >= 3 Then Build = CInt(Val(Parts(2)))
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return String.Format("{0}.{1}.{2}", VersObj.Major, VersObj.Minor, Build)
	End Function

	''' <summary>
	''' A communication check (reading the device's service list) is made when the type is forced
	''' to it, or when the type does not always talk securely on this platform.
	''' </summary>
	Public Function AllowCommCheck(ByVal DevType As Integer, ByVal PlatformTag As String) As Boolean
		Try
			If Not IsValidDevice(DevType) Then Return False
			Dim Feats As DeviceFeatures = Item(DevType)
			Return Feats.ForceCommCheck OrElse (Not Feats.AlwaysSecureComm(PlatformTag))
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' <summary>True when a visible hybrid type with serial cards can be configured.</summary>
	Public Function VCSHybridAllowed() As Boolean
		Try
			If m_Info Is Nothing Then Return False
			For Each Feats As DeviceFeatures In m_Info.Values
				If Feats.DeviceVisible AndAlso Feats.HasSerialCards AndAlso (Feats.PropType = DeviceEnums.PropTypes.Hybrid) Then Return True
			Next
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return False
	End Function

	''' <summary>
	''' The device default passwords this object holds: the non-blank passwords of the types' comm
	''' settings, each once.
	''' </summary>
	Public Function GetAllDefaultPasswords() As HashSet(Of String)
		Dim RetSet As New HashSet(Of String)
		Try
			If m_Info IsNot Nothing Then
				For Each Feats As DeviceFeatures In m_Info.Values
					Dim Passwd As String = Feats.CommSettings.Passwd
					If Not String.IsNullOrEmpty(Passwd) Then RetSet.Add(Passwd)
				Next
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetSet
	End Function

	''' <summary>
	''' One-based port of an item for display. An item on an input base shows base and item
	''' ("2-3"); a channel of a type with serial cards adds card and port ("27 ( 2:3 )").
	''' </summary>
	Public Function GetPortIndexString(ByVal DevType As Integer, ByVal ItemIndex As Integer, ByVal BaseIndex As Integer) As String
		Dim RetStr As String = CStr(ItemIndex + 1)
		Try
			If BaseIndex >= 0 Then
				RetStr = CStr(BaseIndex + 1) & "-" & RetStr
			ElseIf IsValidDevice(DevType) AndAlso Item(DevType).HasSerialCards Then
				Dim CardPort As String = VCSDevice.VCSCardInfo.GetPortString(ItemIndex)
				If CardPort.Length > 0 Then RetStr &= " " & CardPort
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetStr
	End Function

	''' <summary>
	''' Hardware options (HW_Options values) a device can take: a flasher when the type has a flash
	''' style, Polycom, Cistera and SynApps when the type, features and version support them.
	''' </summary>
	Public Function GetHardwareOptions(ByVal MacNum As String, ByVal DevType As DeviceEnums.DeviceTypes, ByVal FeatSet As FeatureSet,
									   ByVal VersObj As Version, ByVal NumChannels As Integer) As List(Of Integer)
		Dim RetList As New List(Of Integer)
		Try
			If Not IsValidDevice(DevType) Then Return RetList
			Dim Feats As DeviceFeatures = Item(DevType)
			If Feats.FlashersPossible Then RetList.Add(DeviceEnums.HW_Options.Flasher)
			If Feats.Polycom.HasFeature(FeatSet, VersObj) Then RetList.Add(DeviceEnums.HW_Options.Polycom)
			If Feats.HasCistera(VersObj, NumChannels) Then RetList.Add(DeviceEnums.HW_Options.Cistera)
			If Feats.SynApps_Main.HasFeature(FeatSet, VersObj) Then RetList.Add(DeviceEnums.HW_Options.SynApps)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetList
	End Function

	''' <summary>
	''' The legacy security of older firmware as features: on a blank or next-generation platform a
	''' version with the legacy destination or source security gets the channel key mode, Secure_Dest
	''' and Secure_Source added, each only when the set lacks it. The result is a copy when anything
	''' is added, otherwise FeatSet itself.
	''' </summary>
	Public Function ConvertLegacySecurity(ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
										  ByVal PlatformTag As String) As FeatureSet
		Try
			If (FeatSet Is Nothing) OrElse (Not IsValidDevice(DevType)) Then Return FeatSet
			If Not (String.IsNullOrWhiteSpace(PlatformTag) OrElse IsNextGenPlatform(PlatformTag)) Then Return FeatSet

			Dim Feats As DeviceFeatures = Item(DevType)
			Dim AddDest As Boolean = Feats.SecureDest_Legacy.HasFeature(VersObj) AndAlso Not FeatSet.Contains(DeviceEnums.FeatureTypes.Secure_Dest)
			Dim AddSource As Boolean = Feats.SecureSource_Legacy.HasFeature(VersObj) AndAlso Not FeatSet.Contains(DeviceEnums.FeatureTypes.Secure_Source)
			If Not (AddDest OrElse AddSource) Then Return FeatSet

			Dim RetSet As FeatureSet = FeatSet.Clone()
			Dim WasLocked As Boolean = RetSet.Locked
			RetSet.Locked = False
			If Not RetSet.Contains(DeviceEnums.FeatureTypes.LanSecurityUseChannelKey) Then
				RetSet.Add(DeviceEnums.FeatureTypes.LanSecurityUseChannelKey, DeviceEnums.LanSecurityModes.PacketOnly)
			End If
			If AddSource Then RetSet.Add(DeviceEnums.FeatureTypes.Secure_Source)
			If AddDest Then RetSet.Add(DeviceEnums.FeatureTypes.Secure_Dest)
			RetSet.Locked = WasLocked
			Return RetSet
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return FeatSet
		End Try
	End Function

	''' <summary>
	''' Input families: types whose inputs offer the same standard functions (the groups of
	''' GetStndInputFunctions) share a family; 0 for types outside them.
	''' </summary>
	Public Shared Function GetInputFamilyID(ByVal DevType As Integer) As Integer
		Select Case DevType
			Case DeviceEnums.DeviceTypes.DevPage, DeviceEnums.DeviceTypes.DevPageIC, DeviceEnums.DeviceTypes.DevPageAmped,
				 DeviceEnums.DeviceTypes.DevOWSpkr, DeviceEnums.DeviceTypes.DevOWSpkrPlus, DeviceEnums.DeviceTypes.DevOWSpkrPlusIC,
				 DeviceEnums.DeviceTypes.DevPagingServer, DeviceEnums.DeviceTypes.DevSign, DeviceEnums.DeviceTypes.DevSignIC
				Return 1
			Case DeviceEnums.DeviceTypes.DevOWSignSpkr, DeviceEnums.DeviceTypes.DevOWDualSignSpkr
				Return 2
			Case DeviceEnums.DeviceTypes.DevTBSpkr, DeviceEnums.DeviceTypes.DevSpkrPlus, DeviceEnums.DeviceTypes.DevSpkrPlusIC,
				 DeviceEnums.DeviceTypes.DevEmergTower, DeviceEnums.DeviceTypes.DevEmergTowerIC, DeviceEnums.DeviceTypes.DevVideoDoor,
				 DeviceEnums.DeviceTypes.DevTBGateway, DeviceEnums.DeviceTypes.DevSignSpkr, DeviceEnums.DeviceTypes.DevSignSpkrIC,
				 DeviceEnums.DeviceTypes.DevDualSignSpkr
				Return 3
			Case DeviceEnums.DeviceTypes.DevStrobe
				Return 4
			Case Else
				Return 0
		End Select
	End Function

	''' <summary>
	''' Default input configuration for a number of inputs per channel: one to four normal inputs;
	''' fewer than one counts as one.
	''' </summary>
	Public Shared Function GetDefaultInputConfig(ByVal DevType As DeviceEnums.DeviceTypes, ByVal NumInputs As Integer) As Integer
		Select Case NumInputs
			Case Is <= 1 : Return DeviceEnums.InputConfigs.Normal
			Case 2 : Return DeviceEnums.InputConfigs.TwoNormal
			Case 3 : Return DeviceEnums.InputConfigs.ThreeNormal
			Case Else : Return DeviceEnums.InputConfigs.FourNormal
		End Select
	End Function

#End Region

#Region "Input and relay methods"

	''' <summary>True for the hybrid input styles (hybrid CPU, hybrid admin and clock gateway).</summary>
	Public Shared Function IsHybridInput(ByVal InputStyle As DeviceEnums.InputStyles) As Boolean
		Return (InputStyle = DeviceEnums.InputStyles.HybridCPU) OrElse (InputStyle = DeviceEnums.InputStyles.HybridAdmin) OrElse
			   (InputStyle = DeviceEnums.InputStyles.ClockGW)
	End Function

	''' <summary>True for the hybrid relay styles (hybrid CPU, hybrid admin and clock gateway).</summary>
	Public Shared Function IsHybridRelay(ByVal RelayStyle As DeviceEnums.RelayStyles) As Boolean
		Return (RelayStyle = DeviceEnums.RelayStyles.HybridCPU) OrElse (RelayStyle = DeviceEnums.RelayStyles.HybridAdmin) OrElse
			   (RelayStyle = DeviceEnums.RelayStyles.ClockGW)
	End Function

	''' <summary>True for a relay driven by the clock: the clock control function of a hybrid CPU or clock gateway relay.</summary>
	Public Shared Function IsClockCtrlRelay(ByVal RelayStyle As DeviceEnums.RelayStyles, ByVal RelayFunction As Integer) As Boolean
		Select Case RelayStyle
			Case DeviceEnums.RelayStyles.HybridCPU : Return (RelayFunction = DeviceEnums.RelayFuncsHybridCPU.ClockCtrl)
			Case DeviceEnums.RelayStyles.ClockGW : Return (RelayFunction = DeviceEnums.RelayFuncsClockGW.ClockCtrl)
			Case Else : Return False
		End Select
	End Function

	''' <summary>Clock types a clock control relay may drive; empty for types without such relays.</summary>
	Public Function GetRelayClockTypes(ByVal DevType As Integer, ByVal VersObj As Version) As List(Of DeviceEnums.RelayClockTypes)
		Dim RetList As New List(Of DeviceEnums.RelayClockTypes)
		Try
			If Not IsValidDevice(DevType) Then Return RetList
			Select Case Item(DevType).RelayStyle
				Case DeviceEnums.RelayStyles.HybridCPU, DeviceEnums.RelayStyles.ClockGW
					For Each ClockType As DeviceEnums.RelayClockTypes In [Enum].GetValues(GetType(DeviceEnums.RelayClockTypes))
						RetList.Add(ClockType)
					Next
			End Select
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetList
	End Function

	''' <summary>Input functions of the hybrid input style of a type; empty for other styles.</summary>
	Public Function GetHybridInputFunctions(ByVal DevType As Integer) As List(Of Integer)
		Dim RetList As New List(Of Integer)
		Try
			If Not IsValidDevice(DevType) Then Return RetList
			Dim FuncType As Type = Nothing
			Select Case Item(DevType).InputStyle
				Case DeviceEnums.InputStyles.HybridCPU : FuncType = GetType(DeviceEnums.InputFuncsHybridCPU)
				Case DeviceEnums.InputStyles.HybridAdmin : FuncType = GetType(DeviceEnums.InputFuncsHybridAdmin)
				Case DeviceEnums.InputStyles.ClockGW : FuncType = GetType(DeviceEnums.InputFuncsClockGW)
			End Select
			If FuncType IsNot Nothing Then
				For Each Func As Integer In [Enum].GetValues(FuncType)
					RetList.Add(Func)
				Next
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetList
	End Function

	''' <summary>
	''' Name of an input function under an input style (the hybrid styles have their own
	''' functions, all others the standard ones); empty for a value the style does not define.
	''' </summary>
	Public Shared Function GetInputFunctionDesc(ByVal InputStyle As DeviceEnums.InputStyles, ByVal InputFunction As Integer) As String
		Select Case InputStyle
			Case DeviceEnums.InputStyles.HybridCPU
				Select Case InputFunction
					Case DeviceEnums.InputFuncsHybridCPU.NotActive : Return "Not Active"
					Case DeviceEnums.InputFuncsHybridCPU.StealthMode : Return "Stealth Mode"
					Case DeviceEnums.InputFuncsHybridCPU.SystemTime : Return "Set System Time"
					Case DeviceEnums.InputFuncsHybridCPU.CrisisMode : Return "Crisis Mode"
					Case DeviceEnums.InputFuncsHybridCPU.GlobalMicOnOff : Return "Global Mic On/Off"
					Case DeviceEnums.InputFuncsHybridCPU.LocalMicOnOff : Return "Local Mic On/Off"
				End Select
			Case DeviceEnums.InputStyles.HybridAdmin
				Select Case InputFunction
					Case DeviceEnums.InputFuncsHybridAdmin.NotActive : Return "Not Active"
					Case DeviceEnums.InputFuncsHybridAdmin.PlayAux1 : Return "Play Aux 1"
					Case DeviceEnums.InputFuncsHybridAdmin.PlayAux2 : Return "Play Aux 2"
					Case DeviceEnums.InputFuncsHybridAdmin.CtrlRelay : Return "Control Relay"
					Case DeviceEnums.InputFuncsHybridAdmin.CrisisMode : Return "Crisis Mode"
				End Select
			Case DeviceEnums.InputStyles.ClockGW
				Select Case InputFunction
					Case DeviceEnums.InputFuncsClockGW.NotActive : Return "Not Active"
					Case DeviceEnums.InputFuncsClockGW.CtrlRelay : Return "Control Relay"
					Case DeviceEnums.InputFuncsClockGW.SystemTime : Return "Set System Time"
				End Select
			Case Else
				Select Case InputFunction
					Case DeviceEnums.InputFuncsStnd.AudioOnOff : Return "Audio On/Off"
					Case DeviceEnums.InputFuncsStnd.CallSwitch : Return "Call Switch"
					Case DeviceEnums.InputFuncsStnd.CallSwitchEmerg : Return "Emergency Call Switch"
					Case DeviceEnums.InputFuncsStnd.CallSwitch904 : Return "Call Switch 904"
					Case DeviceEnums.InputFuncsStnd.ExtSupervision : Return "External Supervision"
					Case DeviceEnums.InputFuncsStnd.PushToPage : Return "Push To Page"
					Case DeviceEnums.InputFuncsStnd.VolumeUp : Return "Volume Up"
					Case DeviceEnums.InputFuncsStnd.VolumeDown : Return "Volume Down"
					Case DeviceEnums.InputFuncsStnd.GroupSelect : Return "Group Select"
					Case DeviceEnums.InputFuncsStnd.Countdown : Return "Countdown"
					Case DeviceEnums.InputFuncsStnd.Lockdown : Return "Lockdown"
					Case DeviceEnums.InputFuncsStnd.PushToStrobe : Return "Push To Strobe"
					Case DeviceEnums.InputFuncsStnd.ToggleStrobe : Return "Toggle Strobe"
					Case DeviceEnums.InputFuncsStnd.StrobeTimer : Return "Strobe Timer"
					Case DeviceEnums.InputFuncsStnd.SynAppsControl : Return DeviceConstants.SYNAPPS_DESC & " Control"
					Case DeviceEnums.InputFuncsStnd.CallAnswer : Return "Call Answer"
					Case DeviceEnums.InputFuncsStnd.DoNotDisturb : Return "Do Not Disturb"
					Case DeviceEnums.InputFuncsStnd.SiteManager : Return "Site Manager"
					Case DeviceEnums.InputFuncsStnd.NotActive : Return "Not Active"
					Case DeviceEnums.InputFuncsStnd.Silence : Return "Silence"
					Case DeviceEnums.InputFuncsStnd.AnalogCapable : Return "Analog Capable"
					Case DeviceEnums.InputFuncsStnd.PwrLoss : Return "Power Loss"
					Case DeviceEnums.InputFuncsStnd.BlockingErr : Return "Blocking Error"
					Case DeviceEnums.InputFuncsStnd.Monitor : Return "Monitor"
				End Select
		End Select
		Return ""
	End Function

	''' <summary>
	''' Name of a relay function under a relay style (the hybrid styles have their own functions,
	''' all others the standard ones); empty for a value the style does not define.
	''' </summary>
	Public Shared Function GetRelayFunctionDesc(ByVal RelayStyle As DeviceEnums.RelayStyles, ByVal RelayFunction As Integer) As String
		Select Case RelayStyle
			Case DeviceEnums.RelayStyles.HybridCPU
				Select Case RelayFunction
					Case DeviceEnums.RelayFuncsHybridCPU.Manual : Return "Manual"
					Case DeviceEnums.RelayFuncsHybridCPU.ClockCtrl : Return "Clock Control"
					Case DeviceEnums.RelayFuncsHybridCPU.CardFault : Return "Card Fault"
					Case DeviceEnums.RelayFuncsHybridCPU.WireFault : Return "Wire Fault"
					Case DeviceEnums.RelayFuncsHybridCPU.CrisisMode : Return "Crisis Mode"
					Case DeviceEnums.RelayFuncsHybridCPU.EmergGroup : Return "Emergency Group"
				End Select
			Case DeviceEnums.RelayStyles.HybridAdmin
				Select Case RelayFunction
					Case DeviceEnums.RelayFuncsHybridAdmin.Manual : Return "Manual"
					Case DeviceEnums.RelayFuncsHybridAdmin.Momentary : Return "Momentary"
					Case DeviceEnums.RelayFuncsHybridAdmin.CrisisMode : Return "Crisis Mode"
				End Select
			Case DeviceEnums.RelayStyles.ClockGW
				Select Case RelayFunction
					Case DeviceEnums.RelayFuncsClockGW.Manual : Return "Manual"
					Case DeviceEnums.RelayFuncsClockGW.ClockCtrl : Return "Clock Control"
					Case DeviceEnums.RelayFuncsClockGW.NTPFailure : Return "NTP Failure"
					Case DeviceEnums.RelayFuncsClockGW.Schedule : Return "Schedule"
				End Select
			Case Else
				Select Case RelayFunction
					Case DeviceEnums.RelayFuncsStnd.OnCall : Return "On Call"
					Case DeviceEnums.RelayFuncsStnd.FollowDTMF : Return "Follow DTMF"
					Case DeviceEnums.RelayFuncsStnd.OnDTMF : Return "On DTMF"
					Case DeviceEnums.RelayFuncsStnd.OnRtpVox : Return "On RTP VOX"
					Case DeviceEnums.RelayFuncsStnd.FollowInput : Return "Follow Input"
					Case DeviceEnums.RelayFuncsStnd.Supervise : Return "Supervise"
					Case DeviceEnums.RelayFuncsStnd.ActiveRing : Return "Active Ring"
					Case DeviceEnums.RelayFuncsStnd.WireSupervise : Return "Wire Supervise"
					Case DeviceEnums.RelayFuncsStnd.FollowCountdown : Return "Follow Countdown"
					Case DeviceEnums.RelayFuncsStnd.NotActive : Return "Not Active"
				End Select
		End Select
		Return ""
	End Function

	''' <summary>
	''' Name of an input configuration; the null configuration (255) is named "None" only when
	''' ShowNullConfig holds True (callers pass the flag as text). Configurations without a name
	''' give an empty string.
	''' </summary>
	Public Shared Function GetInputConfigDesc(ByVal InputConfig As Integer, ByVal ShowNullConfig As String) As String
		Dim ShowNull As Boolean = False
		Boolean.TryParse(ShowNullConfig, ShowNull)
		Select Case InputConfig
			Case DeviceEnums.InputConfigs.Normal : Return "Normal"
			Case DeviceEnums.InputConfigs.NormalEmerg : Return "Normal + Emergency"
			Case DeviceEnums.InputConfigs.NormalEmergVol : Return "Normal + Emergency + Volume Up/Down"
			Case DeviceEnums.InputConfigs.TwoNormal : Return "Two Normal"
			Case DeviceEnums.InputConfigs.ThreeNormal : Return "Three Normal"
			Case DeviceEnums.InputConfigs.FourNormal : Return "Four Normal"
			Case DeviceEnums.InputConfigs.CountdownTimer : Return "Countdown Timer"
			Case DeviceEnums.InputConfigs.VolumeUpDown : Return "Volume Up/Down"
			Case DeviceEnums.InputConfigs.UserDefined : Return "User Defined"
			Case DeviceEnums.InputConfigs.Unknown : Return If(ShowNull, "None", "")
			Case Else : Return ""
		End Select
	End Function

#End Region

#Region "Descriptions"

	''' <summary>Name of an access level (priority) of calls.</summary>
	Public Shared Function GetAccessLevelDesc(ByVal Level As DeviceEnums.AccessLevels) As String
		Select Case Level
			Case DeviceEnums.AccessLevels.Normal : Return "Normal"
			Case DeviceEnums.AccessLevels.NormalEmerg : Return "Normal + Emergency"
			Case DeviceEnums.AccessLevels.Emergency : Return "Emergency"
			Case DeviceEnums.AccessLevels.Ignore : Return "Ignore"
			Case Else : Return ""
		End Select
	End Function

	''' <summary>Name of a codec; CODEC_UNDEF is "None", an unknown value gives an empty string.</summary>
	Public Shared Function GetCodecDesc(ByVal Codec As DeviceEnums.Codecs) As String
		Select Case Codec
			Case DeviceEnums.Codecs.G711 : Return "G.711"
			Case DeviceEnums.Codecs.G722 : Return "G.722"
			Case DeviceEnums.Codecs.G711_G722 : Return "G.711 / G.722"
			Case DeviceEnums.Codecs.CODEC_UNDEF : Return "None"
			Case Else : Return ""
		End Select
	End Function

	''' <summary>Tool tip text of a communication state.</summary>
	Public Shared Function GetCommStateTip(ByVal CommState As DeviceEnums.CommStates) As String
		Select Case CommState
			Case DeviceEnums.CommStates.Secure : Return "Secure communications: no telnet or ftp service is running on the device."
			Case DeviceEnums.CommStates.Unsecure : Return "Unsecure communications: telnet or ftp service is running on the device."
			Case DeviceEnums.CommStates.AlwaysSecure : Return "This device always uses secure communications."
			Case DeviceEnums.CommStates.AlwaysUnsecure : Return "This device always uses unsecure communications."
			Case DeviceEnums.CommStates.Indeterminate : Return "The communication state of this device could not be determined."
			Case Else : Return "The communication state of this device is unknown."
		End Select
	End Function

	''' <summary>Name of a user type of secure users.</summary>
	Public Shared Function GetUserTypeDesc(ByVal UserType As DeviceEnums.UserTypes) As String
		Select Case UserType
			Case DeviceEnums.UserTypes.PinOnly : Return "PIN Only"
			Case DeviceEnums.UserTypes.PinPasswd : Return "PIN and Password"
			Case DeviceEnums.UserTypes.HotpTime : Return "HOTP (Time Based)"
			Case Else : Return ""
		End Select
	End Function

	''' <summary>Name of a network port type.</summary>
	Public Shared Function GetNetPortDesc(ByVal PortType As DeviceEnums.NetPortTypes) As String
		Select Case PortType
			Case DeviceEnums.NetPortTypes.V1CtlPort : Return "V1 Control"
			Case DeviceEnums.NetPortTypes.V2CtlPort : Return "V2 Control"
			Case DeviceEnums.NetPortTypes.V2AudioPort : Return "V2 Audio"
			Case DeviceEnums.NetPortTypes.SetupPort : Return "Setup"
			Case DeviceEnums.NetPortTypes.SecSetupPort : Return "Secure Setup"
			Case DeviceEnums.NetPortTypes.DebugPort : Return "Debug"
			Case DeviceEnums.NetPortTypes.DebugSecPort : Return "Secure Debug"
			Case DeviceEnums.NetPortTypes.RouterPort : Return "Router"
			Case Else : Return "Unknown"
		End Select
	End Function

	''' <summary>US zone name of a UTC hour offset (Eastern to Hawaii); empty for other offsets.</summary>
	Public Shared Function GetTimeZoneDesc(ByVal HoursOffset As Integer) As String
		Select Case HoursOffset
			Case DeviceConstants.TZ_EASTERN_OFF : Return "Eastern"
			Case DeviceConstants.TZ_CENTRAL_OFF : Return "Central"
			Case DeviceConstants.TZ_MOUNTAIN_OFF : Return "Mountain"
			Case DeviceConstants.TZ_PACIFIC_OFF : Return "Pacific"
			Case DeviceConstants.TZ_ALASKA_OFF : Return "Alaska"
			Case DeviceConstants.TZ_HAWAII_OFF : Return "Hawaii"
			Case Else : Return ""
		End Select
	End Function

	''' <summary>Platform name of a platform tag: aliases of one platform give its name, and an ALL_ tag keeps the prefix.</summary>
	Public Shared Function TranslatePlatform(ByVal PlatformTag As String) As String
		If String.IsNullOrWhiteSpace(PlatformTag) Then Return ""
		Dim Tag As String = PlatformTag.Trim.ToUpperInvariant
		If Tag.StartsWith(DeviceConstants.ALL_PLATFORM_PREFIX, StringComparison.Ordinal) Then
			Return DeviceConstants.ALL_PLATFORM_PREFIX & TranslatePlatform(Tag.Substring(DeviceConstants.ALL_PLATFORM_PREFIX.Length))
		End If
		If (Tag = DeviceConstants.BF_PLATFORM_MAIN) OrElse (Tag = DeviceConstants.BF_PLATFORM_ALT) Then Return DeviceConstants.BF_PLATFORM_ALT
		If Tag.StartsWith(DeviceConstants.CF_PREFIX, StringComparison.Ordinal) Then Return DeviceConstants.CF_PLATFORM
		Return Tag
	End Function

	''' <summary>
	''' Platform rev shown for a device, followed by its platform name and any specific firmware
	''' tag, e.g. "2.1 (IMX) [SPECIAL]"; empty without a platform rev.
	''' </summary>
	Public Shared Function FixPlatformRev(ByVal PlatformRev As String, ByVal PlatformTag As String, ByVal FirmwareTag As String) As String
		If String.IsNullOrWhiteSpace(PlatformRev) Then Return ""
		Dim RetStr As String = PlatformRev.Trim
		If Not String.IsNullOrWhiteSpace(PlatformTag) Then RetStr &= " (" & TranslatePlatform(PlatformTag) & ")"
		If Not String.IsNullOrWhiteSpace(FirmwareTag) Then RetStr &= " [" & FirmwareTag.Trim & "]"
		Return RetStr
	End Function

#End Region

#Region "Network methods"

	''' <summary>True for one of the factory default static addresses of the devices.</summary>
	Public Shared Function HasDefaultIPAddr(ByVal IPAddr As String) As Boolean
		If String.IsNullOrWhiteSpace(IPAddr) Then Return False
		Select Case IPAddr.Trim
			Case DefaultConstants.DEF_VIP_STATIC_IP, DefaultConstants.DEF_BF_STATIC_IP, DefaultConstants.DEF_CPU_STATIC_IP
				Return True
			Case Else
				Return False
		End Select
	End Function

	''' <summary>Longest address an address style takes: a full host name, a short host name, a dotted IP, or none.</summary>
	Public Shared Function GetMaxAddrLength(ByVal AddrStyle As DeviceEnums.AddrStyles) As Integer
		Select Case AddrStyle
			Case DeviceEnums.AddrStyles.Unlimited : Return DeviceConstants.HOST_NAME_FULL_LEN
			Case DeviceEnums.AddrStyles.ShortHost : Return DeviceConstants.SHORT_HOST_FULL_LEN
			Case DeviceEnums.AddrStyles.IPOnly : Return "255.255.255.255".Length
			Case Else : Return 0
		End Select
	End Function

	''' <summary>RTP audio port of a channel: the default audio port, two ports per channel.</summary>
	Public Shared Function GetRTPAudioPort(ByVal Channel As Integer) As Integer
		Return DefaultConstants.DEF_RTP_AUDIO_PORT + (2 * Math.Max(Channel, 0))
	End Function

	''' <summary>The DSCP byte values a device may use, in ascending order.</summary>
	Public Shared Function GetDSCPBytes() As List(Of DeviceEnums.DSCP_Bytes)
		Dim RetList As New List(Of DeviceEnums.DSCP_Bytes)
		For Each Value As DeviceEnums.DSCP_Bytes In [Enum].GetValues(GetType(DeviceEnums.DSCP_Bytes))
			RetList.Add(Value)
		Next
		RetList.Sort()
		Return RetList
	End Function

	''' <summary>Name of a DSCP byte value (EF, AF11, CS0, ...), or the number when it has none.</summary>
	Public Shared Function GetDSCPShortDesc(ByVal Value As Integer) As String
		If [Enum].IsDefined(GetType(DeviceEnums.DSCP_Bytes), Value) Then Return [Enum].GetName(GetType(DeviceEnums.DSCP_Bytes), Value)
		Return CStr(Value)
	End Function

	''' <summary>
	''' Name, code point and byte of a DSCP byte value, e.g. "EF (DSCP 46, 0xB8)"; empty for a
	''' value that is no DSCP byte.
	''' </summary>
	Public Shared Function GetDSCPFullDesc(ByVal Value As Integer) As String
		If Not [Enum].IsDefined(GetType(DeviceEnums.DSCP_Bytes), Value) Then Return ""
		Return String.Format("{0} (DSCP {1}, 0x{2:X2})", [Enum].GetName(GetType(DeviceEnums.DSCP_Bytes), Value), Value \ 4, Value)
	End Function

#End Region
End Class
