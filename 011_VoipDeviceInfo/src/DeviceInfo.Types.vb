Partial Public Class DeviceInfo
#Region "Device type methods"

	''' <summary>True when DevType is a device type this object holds features for.</summary>
	Public Function IsValidDevice(ByVal DevType As Integer) As Boolean
		Try
			Return (m_Info IsNot Nothing) AndAlso m_Info.ContainsKey(DevType)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' <summary>
	''' Communication state of a device: AlwaysSecure for types that only talk securely on this
	''' platform, Unknown while no daemon list was read, otherwise Unsecure when the device runs an
	''' unsecured service daemon (telnet or ftp) and Secure when it does not.
	''' </summary>
	Public Function GetCommState(ByVal DevType As Integer, ByVal PlatformTag As String, ByVal ScanState As Integer,
								 ByVal DaemonList As IEnumerable(Of String)) As DeviceEnums.CommStates
		Dim RetVal As DeviceEnums.CommStates = DeviceEnums.CommStates.Unknown
		Try
			If IsValidDevice(DevType) Then
				If Item(DevType).AlwaysSecureComm(PlatformTag) Then
					RetVal = DeviceEnums.CommStates.AlwaysSecure
				ElseIf DaemonList IsNot Nothing Then
					RetVal = DeviceEnums.CommStates.Secure
					For Each Daemon As String In DaemonList
						Dim Name As String = If(Daemon, "").Trim.ToLowerInvariant
						If Name.StartsWith("telnet") OrElse Name.StartsWith("ftp") Then
							RetVal = DeviceEnums.CommStates.Unsecure
							Exit For
						End If
					Next
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetVal
	End Function

	''' <summary>
	''' Fills CardList with one slot per serial card needed for NumChans ports, each holding the
	''' first card type valid for the device. False when the type has no serial cards.
	''' </summary>
	Public Function InitCardList(ByVal DevType As Integer, ByVal NumChans As Integer, ByRef CardList As List(Of Integer)) As Boolean
		Try
			CardList = Nothing
			If Not IsValidDevice(DevType) Then Return False
			Dim Cards As VCSDevice.VCSCardInfo = Item(DevType).CardInfo
			If Cards Is Nothing Then Return False

			Dim DefType As Integer = VCSDevice.VCSDeviceInfo.CardTypes.None
			Dim ValidTypes As List(Of VCSDevice.VCSDeviceInfo.CardTypes) = Cards.GetValidTypes()
			If (ValidTypes IsNot Nothing) AndAlso (ValidTypes.Count > 0) Then DefType = ValidTypes(0)

			CardList = New List(Of Integer)
			For Index As Integer = 1 To VCSDevice.VCSCardInfo.GetNumCards(NumChans)
				CardList.Add(DefType)
			Next
			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' <summary>
	''' Number of SIP channels of a device: none without SIP settings, otherwise the enhanced or basic
	''' channel count of the type (all NumChannels when the type names none), at most NumChannels.
	''' </summary>
	Public Function GetNumSIPChannels(ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
									  ByVal NumChannels As Integer) As Integer
		Try
			If Not IsValidDevice(DevType) Then Return 0
			Dim Feats As DeviceFeatures = Item(DevType)
			If (Feats.SIPLevel = DeviceEnums.SIPLevels.None) OrElse (Not Feats.SIPSettings.HasFeature(FeatSet, VersObj)) Then Return 0

			Dim NumSIP As Integer
			If Feats.SIPEnhanced.HasFeature(FeatSet, VersObj) Then
				NumSIP = Feats.SIPEnhancedChannels
			Else
				NumSIP = Feats.SIPBasicChannels
			End If
			If (NumSIP <= 0) OrElse ((NumChannels > 0) AndAlso (NumSIP > NumChannels)) Then NumSIP = NumChannels
			Return Math.Max(NumSIP, 0)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return 0
		End Try
	End Function

	''' <summary>
	''' Number of SIP channels that may be active at once: the SIP channels of the device, limited
	''' to the store and play maximum when StoreFwdType is StoreAndPlay.
	''' </summary>
	Public Function GetNumSIPActive(ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
									ByVal ChanLimit As Integer, ByVal TranPerMode As Integer, ByVal StoreFwdType As Integer) As Integer
		Try
			If Not IsValidDevice(DevType) Then Return 0
			Dim Feats As DeviceFeatures = Item(DevType)

			Dim NumSIP As Integer = GetNumSIPChannels(DevType, FeatSet, VersObj, ChanLimit)
			If (StoreFwdType = DeviceEnums.StoreFwdTypes.StoreAndPlay) AndAlso (Feats.MaxStorePlay > 0) Then
				NumSIP = Math.Min(NumSIP, Feats.MaxStorePlay)
			End If
			Return NumSIP
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return 0
		End Try
	End Function

	''' <summary>True when the type keeps one global one-way flag instead of one per channel.</summary>
	Public Function SupportsOneWayGlobal(ByVal DevType As Integer, Optional ByVal VersObj As Version = Nothing) As Boolean
		Try
			If Not IsValidDevice(DevType) Then Return False
			Dim Feats As DeviceFeatures = Item(DevType)
			If Not Feats.OneWayGlobal Then Return False
			Return (VersObj Is Nothing) OrElse Feats.OneWayFlag.HasFeature(VersObj)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' <summary>How code maps label a device type: servers, consoles, or plain devices.</summary>
	Public Shared Function GetCodeMapDevType(ByVal DevType As DeviceEnums.DeviceTypes) As DeviceEnums.CodeMapDevTypes
		Select Case DevType
			Case DeviceEnums.DeviceTypes.DevFeatureServer, DeviceEnums.DeviceTypes.DevPagingServer,
				 DeviceEnums.DeviceTypes.DevAppServer, DeviceEnums.DeviceTypes.DevAppServerPro,
				 DeviceEnums.DeviceTypes.DevPhoneServer, DeviceEnums.DeviceTypes.DevMailServer,
				 DeviceEnums.DeviceTypes.DevCCServer
				Return DeviceEnums.CodeMapDevTypes.Server
			Case DeviceEnums.DeviceTypes.DevIPConsole
				Return DeviceEnums.CodeMapDevTypes.Console
			Case Else
				Return DeviceEnums.CodeMapDevTypes.Device
		End Select
	End Function

#End Region

#Region "Feature group methods"

	''' <summary>
	''' Feature types of a group. Each group's features carry the group's name prefix
	''' (GB_, IC_, Sign_, ...); the volume controls are the global volume features. A group with no
	''' features of its own gives an empty list.
	''' </summary>
	Public Shared Function GetFeatureTypesForGroup(ByVal Group As DeviceEnums.FeatureGroups) As List(Of DeviceEnums.FeatureTypes)
		Dim RetList As New List(Of DeviceEnums.FeatureTypes)
		Try
			Dim Prefix As String = ""
			Select Case Group
				Case DeviceEnums.FeatureGroups.GlobalVals : Prefix = "GB_"
				Case DeviceEnums.FeatureGroups.InformaCast : Prefix = "IC_"
				Case DeviceEnums.FeatureGroups.SynApps : Prefix = "SynApps_"
				Case DeviceEnums.FeatureGroups.SignDisplay : Prefix = "Sign_"
				Case DeviceEnums.FeatureGroups.Polycom : Prefix = "Polycom_"
				Case DeviceEnums.FeatureGroups.SIPStandard, DeviceEnums.FeatureGroups.SIPEnhanced : Prefix = "SIP_"
				Case DeviceEnums.FeatureGroups.SNMP : Prefix = "SNMP_"
				Case DeviceEnums.FeatureGroups.ThreatLevels : Prefix = "TLI_"
				Case DeviceEnums.FeatureGroups.LineSupervision : Prefix = "LineSuper_"
				Case DeviceEnums.FeatureGroups.InputSupervision : Prefix = "InputSuper_"
				Case DeviceEnums.FeatureGroups.GroundSupervision : Prefix = "GroundSuper_"
				Case DeviceEnums.FeatureGroups.SignCountdown : Prefix = "SignCD_"
				Case DeviceEnums.FeatureGroups.MQTT : Prefix = "MQTT_"
				Case DeviceEnums.FeatureGroups.ValGateway : Prefix = "ValGateway_"
				Case DeviceEnums.FeatureGroups.WebInterface : Prefix = "Web_"
				Case DeviceEnums.FeatureGroups.Codecs : Prefix = "Codecs_"
				Case DeviceEnums.FeatureGroups.Security : Prefix = "Secure_"
				Case DeviceEnums.FeatureGroups.VLAN : Prefix = "VLAN_"
				Case DeviceEnums.FeatureGroups.DeviceSupervision : Prefix = "DevSuper_"
				Case DeviceEnums.FeatureGroups.CACert : Prefix = "CACert_"
				Case DeviceEnums.FeatureGroups.DevCert : Prefix = "DevCert_"
				Case DeviceEnums.FeatureGroups.Inputs : Prefix = "Inputs_"
				Case DeviceEnums.FeatureGroups.WiFi : Prefix = "WiFi_"
				Case DeviceEnums.FeatureGroups.EncryptComms : Prefix = "EncryptComms_"
				Case DeviceEnums.FeatureGroups.RelaySchedule : Prefix = "RelaySched_"
				Case DeviceEnums.FeatureGroups.CallStatus : Prefix = "CallStatus_"
				Case DeviceEnums.FeatureGroups.VolumeOffset : Prefix = "VolOffset_"
				Case DeviceEnums.FeatureGroups.VPH : Prefix = "VPH_"
				Case DeviceEnums.FeatureGroups.UTM : Prefix = "UTM_"
				Case DeviceEnums.FeatureGroups.ChHost : RetList.Add(DeviceEnums.FeatureTypes.ChannelHost)
				Case DeviceEnums.FeatureGroups.VolumeControls
					RetList.AddRange({DeviceEnums.FeatureTypes.GB_VolumeControls, DeviceEnums.FeatureTypes.GB_RecVol,
									  DeviceEnums.FeatureTypes.GB_XmtVol, DeviceEnums.FeatureTypes.GB_ChnlPageVol,
									  DeviceEnums.FeatureTypes.GB_ExtRecVol, DeviceEnums.FeatureTypes.GB_ExtXmtVol})
			End Select

			If Prefix.Length > 0 Then
				For Each FeatType As DeviceEnums.FeatureTypes In [Enum].GetValues(GetType(DeviceEnums.FeatureTypes))
					Dim Name As String = FeatType.ToString
					If Not Name.StartsWith(Prefix, StringComparison.Ordinal) Then Continue For
					' SIP_Enhanced and the enhanced night ring belong to the enhanced SIP group only.
					Dim IsEnhanced As Boolean = Name.StartsWith("SIP_") AndAlso Name.Contains("Enhanced")
					If (Group = DeviceEnums.FeatureGroups.SIPStandard AndAlso IsEnhanced) OrElse
					   (Group = DeviceEnums.FeatureGroups.SIPEnhanced AndAlso Not IsEnhanced) Then Continue For
					RetList.Add(FeatType)
				Next
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return RetList
	End Function

	''' <summary>Feature types of all the groups, each type listed once.</summary>
	Public Shared Function GetFeatureTypesForGroups(ByVal Groups As List(Of DeviceEnums.FeatureGroups)) As List(Of DeviceEnums.FeatureTypes)
		Dim RetList As New List(Of DeviceEnums.FeatureTypes)
		If Groups IsNot Nothing Then
			For Each Group As DeviceEnums.FeatureGroups In Groups
				For Each FeatType As DeviceEnums.FeatureTypes In GetFeatureTypesForGroup(Group)
					If Not RetList.Contains(FeatType) Then RetList.Add(FeatType)
				Next
			Next
		End If
		Return RetList
	End Function

	''' <summary>Most rings before forwarding on no answer: extended when the set supports it.</summary>
	Public Shared Function GetMaxNumRings(ByVal FeatSet As FeatureSet) As Integer
		If (FeatSet IsNot Nothing) AndAlso FeatSet.Supports(DeviceEnums.FeatureTypes.GB_FwdNoAnswer) Then
			Return DeviceConstants.EXT_NUM_RINGS_MAX
		End If
		Return DeviceConstants.STD_NUM_RINGS_MAX
	End Function

#End Region

#Region "Code list methods"

	''' <summary>
	''' Code list item type that holds codes of CodeType, or Unknown when code lists do not hold
	''' that kind of code.
	''' </summary>
	Public Shared Function GetCodeListItemType(ByVal CodeType As DeviceEnums.CodeTypes) As DeviceEnums.CodeListItemTypes
		Select Case CodeType
			Case DeviceEnums.CodeTypes.CodeListChannelCode : Return DeviceEnums.CodeListItemTypes.Channel
			Case DeviceEnums.CodeTypes.CodeListAuxCode : Return DeviceEnums.CodeListItemTypes.AuxInput
			Case DeviceEnums.CodeTypes.CodeListIOCode : Return DeviceEnums.CodeListItemTypes.IOControl
			Case DeviceEnums.CodeTypes.SystemsDirector : Return DeviceEnums.CodeListItemTypes.SystemsDirector
			Case DeviceEnums.CodeTypes.SystemsPortal : Return DeviceEnums.CodeListItemTypes.SystemsPortal
			Case DeviceEnums.CodeTypes.GroupCacheCode : Return DeviceEnums.CodeListItemTypes.Group
			Case DeviceEnums.CodeTypes.idialCodeReplace : Return DeviceEnums.CodeListItemTypes.idialCodeReplace
			Case Else : Return DeviceEnums.CodeListItemTypes.Unknown
		End Select
	End Function

	''' <summary>
	''' Code type of the codes a code list item type holds. An item type without its own code type
	''' gives the general code list type ButtonCodes, or UnknownCode when MustMatchType is set.
	''' </summary>
	Public Shared Function GetCodeListCodeType(ByVal ItemType As Integer, ByVal MustMatchType As Boolean) As DeviceEnums.CodeTypes
		For Each CodeType As DeviceEnums.CodeTypes In [Enum].GetValues(GetType(DeviceEnums.CodeTypes))
			Dim ListType As DeviceEnums.CodeListItemTypes = GetCodeListItemType(CodeType)
			If (ListType <> DeviceEnums.CodeListItemTypes.Unknown) AndAlso (CInt(ListType) = ItemType) Then Return CodeType
		Next
		If MustMatchType OrElse (ItemType = DeviceEnums.CodeListItemTypes.Unknown) Then Return DeviceEnums.CodeTypes.UnknownCode
		Return DeviceEnums.CodeTypes.ButtonCodes
	End Function

#End Region

#Region "Input methods"

	''' <summary>
	''' Type of input InputNum under an input configuration. Fixed inputs are all normal; an input
	''' beyond the configuration's terminal block inputs is Unknown.
	''' </summary>
	Public Shared Function GetInputType(ByVal DevType As Integer, ByVal ConfigStyle As DeviceEnums.InputConfigStyles,
										ByVal InputConfig As DeviceEnums.InputConfigs, ByVal InputNum As Integer) As DeviceEnums.InputTypes
		If InputNum < 0 Then Return DeviceEnums.InputTypes.Unknown
		If ConfigStyle = DeviceEnums.InputConfigStyles.FixedInputs Then Return DeviceEnums.InputTypes.Normal
		If InputNum >= GetTBInputCount(InputConfig) Then Return DeviceEnums.InputTypes.Unknown

		Select Case InputConfig
			Case DeviceEnums.InputConfigs.NormalEmerg
				Return If(InputNum = 0, DeviceEnums.InputTypes.Normal, DeviceEnums.InputTypes.Emergency)
			Case DeviceEnums.InputConfigs.NormalEmergVol
				Return {DeviceEnums.InputTypes.Normal, DeviceEnums.InputTypes.Emergency,
						DeviceEnums.InputTypes.VolumeUp, DeviceEnums.InputTypes.VolumeDown}(InputNum)
			Case DeviceEnums.InputConfigs.CountdownTimer
				Return DeviceEnums.InputTypes.Countdown
			Case DeviceEnums.InputConfigs.VolumeUpDown
				Return If(InputNum = 0, DeviceEnums.InputTypes.VolumeUp, DeviceEnums.InputTypes.VolumeDown)
			Case Else
				Return DeviceEnums.InputTypes.Normal
		End Select
	End Function

	''' <summary>Number of terminal block inputs an input configuration uses.</summary>
	Public Shared Function GetTBInputCount(ByVal InputConfig As DeviceEnums.InputConfigs) As Integer
		Select Case InputConfig
			Case DeviceEnums.InputConfigs.Normal, DeviceEnums.InputConfigs.CountdownTimer : Return 1
			Case DeviceEnums.InputConfigs.NormalEmerg, DeviceEnums.InputConfigs.TwoNormal,
				 DeviceEnums.InputConfigs.VolumeUpDown : Return 2
			Case DeviceEnums.InputConfigs.ThreeNormal : Return 3
			Case DeviceEnums.InputConfigs.NormalEmergVol, DeviceEnums.InputConfigs.FourNormal : Return 4
			Case Else : Return 0
		End Select
	End Function

	''' <summary>
	''' Input configurations a configurable input board offers: the standard configurations, from
	''' Normal to VolumeUpDown.
	''' </summary>
	Public Shared Function GetInputConfigTypes(ByVal DevType As DeviceEnums.DeviceTypes) As List(Of Integer)
		Dim RetList As New List(Of Integer)
		For Each Config As DeviceEnums.InputConfigs In [Enum].GetValues(GetType(DeviceEnums.InputConfigs))
			If GetTBInputCount(Config) > 0 Then RetList.Add(Config)
		Next
		Return RetList
	End Function

	''' <summary>
	''' LED of an input: inputs that make or take calls (normal and emergency) light the LED of their
	''' position, numbered from 1; volume, countdown and unknown inputs have none (0).
	''' </summary>
	Public Shared Function GetInputLedValue(ByVal ConfigStyle As DeviceEnums.InputConfigStyles, ByVal InputConfig As Integer,
											ByVal InputType As Integer, ByVal InputNum As Integer) As Integer
		Select Case InputType
			Case DeviceEnums.InputTypes.Normal, DeviceEnums.InputTypes.Emergency
				Return InputNum + 1
			Case Else
				Return 0
		End Select
	End Function

	''' <summary>The countdown keypad configuration is only possible on the first input base.</summary>
	Public Shared Function InputChannelAllowsCountdown(ByVal BaseIndex As Integer) As Boolean
		Return (BaseIndex = 0)
	End Function

	''' <summary>An audio toggle input turns channel VOX off wherever inputs are configurable.</summary>
	Public Shared Function EnforceVoxAudioToggle(ByVal ConfigStyle As DeviceEnums.InputConfigStyles) As Boolean
		Return (ConfigStyle <> DeviceEnums.InputConfigStyles.FixedInputs)
	End Function

	''' <summary>True for the call and page functions, which dial a destination.</summary>
	Private Shared Function IsCallFunction(ByVal InputFunction As Integer) As Boolean
		Return (InputFunction = DeviceEnums.InputFuncsStnd.CallSwitch Or
				InputFunction = DeviceEnums.InputFuncsStnd.CallSwitchEmerg Or
				InputFunction = DeviceEnums.InputFuncsStnd.CallSwitch904 Or
				InputFunction = DeviceEnums.InputFuncsStnd.PushToPage)
	End Function

	''' <summary>Only the call and page functions use an auto-destination.</summary>
	Public Shared Function InputFuncAllowsAutoDest(ByVal ConfigStyle As DeviceEnums.InputConfigStyles, ByVal InputFunction As Integer) As Boolean
		Return IsCallFunction(InputFunction)
	End Function

	''' <summary>The call and page functions carry an access level (priority).</summary>
	Public Shared Function InputFuncAllowsAccessLevel(ByVal IsSerCard As Boolean, ByVal InputFunction As Integer) As Boolean
		Return IsCallFunction(InputFunction)
	End Function

	''' <summary>Auto answer and voice announce apply to the call switch functions.</summary>
	Public Shared Function InputFuncAllowsAutoAnsVoiceAnn(ByVal IsSerCard As Boolean, ByVal InputFunction As Integer) As Boolean
		Return (InputFunction = DeviceEnums.InputFuncsStnd.CallSwitch Or
				InputFunction = DeviceEnums.InputFuncsStnd.CallSwitchEmerg Or
				InputFunction = DeviceEnums.InputFuncsStnd.CallSwitch904)
	End Function

	''' <summary>
	''' Activate on (make or break) applies to every function but NotActive, VolumeUp, VolumeDown and
	''' GroupSelect, as for the ignore boot flag.
	''' </summary>
	Public Shared Function InputFuncAllowsActivateOn(ByVal InputFunction As Integer) As Boolean
		Return InputFuncAllowsIgnoreBoot(InputFunction)
	End Function

	''' <summary>Functions that act on one channel of the device.</summary>
	Public Shared Function InputFuncAllowsChannel(ByVal InputFunction As Integer) As Boolean
		Select Case InputFunction
			Case DeviceEnums.InputFuncsStnd.AudioOnOff, DeviceEnums.InputFuncsStnd.CallSwitch,
				 DeviceEnums.InputFuncsStnd.CallSwitchEmerg, DeviceEnums.InputFuncsStnd.CallSwitch904,
				 DeviceEnums.InputFuncsStnd.PushToPage, DeviceEnums.InputFuncsStnd.VolumeUp,
				 DeviceEnums.InputFuncsStnd.VolumeDown, DeviceEnums.InputFuncsStnd.CallAnswer,
				 DeviceEnums.InputFuncsStnd.DoNotDisturb, DeviceEnums.InputFuncsStnd.Lockdown
				Return True
			Case Else
				Return False
		End Select
	End Function

#End Region

#Region "Relay, flasher and address methods"

	''' <summary>Standard relay functions a device type may use.</summary>
	Public Shared Function GetRelayFunctions(ByVal DevType As DeviceEnums.DeviceTypes, ByVal FeatSet As FeatureSet) As List(Of Integer)
		Dim RetList As New List(Of Integer)
		For Each Func As DeviceEnums.RelayFuncsStnd In [Enum].GetValues(GetType(DeviceEnums.RelayFuncsStnd))
			RetList.Add(Func)
		Next
		Return RetList
	End Function

	''' <summary>True for a clock gateway relay driven by the relay schedule.</summary>
	Public Shared Function IsScheduleRelay(ByVal RelayStyle As DeviceEnums.RelayStyles, ByVal RelayFunction As Integer) As Boolean
		Return (RelayStyle = DeviceEnums.RelayStyles.ClockGW) AndAlso (RelayFunction = DeviceEnums.RelayFuncsClockGW.Schedule)
	End Function

	''' <summary>True when a flasher of this style can flash for audio pages.</summary>
	Public Shared Function CanFlashAudio(ByVal FlashStyle As DeviceEnums.FlashStyles) As Boolean
		Return (FlashStyle = DeviceEnums.FlashStyles.Audio) OrElse (FlashStyle = DeviceEnums.FlashStyles.Both)
	End Function

	''' <summary>True when a flasher of this style can flash for text pages.</summary>
	Public Shared Function CanFlashText(ByVal FlashStyle As DeviceEnums.FlashStyles) As Boolean
		Return (FlashStyle = DeviceEnums.FlashStyles.Text) OrElse (FlashStyle = DeviceEnums.FlashStyles.Both)
	End Function

	''' <summary>True for a domain-qualified host name, which a short host style cannot take.</summary>
	Public Shared Function AddrIsLongHost(ByVal Address As String) As Boolean
		If String.IsNullOrWhiteSpace(Address) Then Return False
		Return Address.Trim.Contains(".")
	End Function

	''' <summary>RTP video port of a channel: the default video port, two ports per channel.</summary>
	Public Shared Function GetRTPVideoPort(ByVal Channel As Integer) As Integer
		Return DefaultConstants.DEF_RTP_VIDEO_PORT + (2 * Math.Max(Channel, 0))
	End Function

	''' <summary>Platform tags of the next-generation platforms; IncludeBlank adds an empty tag.</summary>
	Public Shared Function GetNextGenPlatforms(ByVal IncludeBlank As Boolean) As List(Of String)
		Dim RetList As New List(Of String)(NEXT_GEN_PLATFORMS)
		If IncludeBlank Then RetList.Add("")
		Return RetList
	End Function

#End Region
End Class
